-- The release setups of a batch class.
SELECT * FROM ReleaseSetup WHERE BatchDefID = @BatchDefID ORDER BY ReleaseSetupID
