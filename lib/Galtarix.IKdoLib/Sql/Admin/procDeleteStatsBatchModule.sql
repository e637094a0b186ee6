-- Deletes up to 1000 rows started through ThruDate; called until it deletes fewer.
DELETE FROM StatsBatchModule WHERE StatsBatchModuleID IN
    (SELECT StatsBatchModuleID FROM StatsBatchModule WHERE StartDateTime < date(@ThruDate, '+1 day') LIMIT 1000)
