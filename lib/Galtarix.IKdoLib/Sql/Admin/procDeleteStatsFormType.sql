-- Deletes up to 1000 rows started through ThruDate; called until it deletes fewer.
DELETE FROM StatsFormType WHERE StatsFormTypeID IN
    (SELECT StatsFormTypeID FROM StatsFormType WHERE StartDateTime < date(@ThruDate, '+1 day') LIMIT 1000)
