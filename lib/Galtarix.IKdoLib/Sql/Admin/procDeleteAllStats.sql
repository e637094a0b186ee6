DELETE FROM StatsModuleLaunch; DELETE FROM StatsBatchModule; DELETE FROM StatsBatch; DELETE FROM StatsFormType
