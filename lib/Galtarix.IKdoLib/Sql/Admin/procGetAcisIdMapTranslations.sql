-- The ID translations of a batch class; its GUID matches with or without braces, in any case.
SELECT TableName, ColumnName, OriginalID, NewID FROM AcisIdMap
WHERE lower(trim(BatchDefGUID, '{}')) = lower(trim(@strBatchDefGUID, '{}'))
ORDER BY AcisIdMapID
