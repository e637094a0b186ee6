-- The custom properties of the release setups of a batch class.
SELECT CustomProperty.* FROM CustomProperty
JOIN ReleaseSetup ON ReleaseSetup.ReleaseSetupID = CustomProperty.ReleaseSetupID
WHERE ReleaseSetup.BatchDefID = @lBatchDefID
ORDER BY CustomProperty.CustomPropertyID
