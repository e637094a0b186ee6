-- Deletes up to 1000 rows started through ThruDate; called until it deletes fewer.
DELETE FROM StatsModuleLaunch WHERE StatsModuleLaunchID IN
    (SELECT StatsModuleLaunchID FROM StatsModuleLaunch WHERE StartDateTime < date(@ThruDate, '+1 day') LIMIT 1000)
