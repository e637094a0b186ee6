--Index IndexFieldID, FolderID, IndexFieldID
SELECT FolderID, IndexFieldID, Value, ConfidenceVal, AutoIndexed FROM FolderField ORDER BY FolderID, IndexFieldID
