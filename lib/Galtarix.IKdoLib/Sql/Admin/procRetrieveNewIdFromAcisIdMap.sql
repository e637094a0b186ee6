SELECT NewID FROM AcisIdMap
WHERE lower(trim(BatchDefGUID, '{}')) = lower(trim(@strBatchDefGUID, '{}'))
  AND TableName = @strTableName COLLATE NOCASE AND ColumnName = @strColumnName COLLATE NOCASE
  AND OriginalID = @nInputID
ORDER BY AcisIdMapID DESC
