-- Deletes up to 1000 rows started through ThruDate; called until it deletes fewer.
DELETE FROM StatsBatch WHERE StatsBatchID IN
    (SELECT StatsBatchID FROM StatsBatch WHERE StartDateTime < date(@ThruDate, '+1 day') LIMIT 1000)
