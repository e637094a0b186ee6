-- The statistics rows started before the day after ThruDate.
SELECT (SELECT COUNT(*) FROM StatsModuleLaunch WHERE StartDateTime < date(@ThruDate, '+1 day'))
     + (SELECT COUNT(*) FROM StatsBatchModule WHERE StartDateTime < date(@ThruDate, '+1 day'))
     + (SELECT COUNT(*) FROM StatsBatch WHERE StartDateTime < date(@ThruDate, '+1 day'))
     + (SELECT COUNT(*) FROM StatsFormType WHERE StartDateTime < date(@ThruDate, '+1 day')) AS RecordCount
