-- The folder index values of the documents directly under the batch, in the order of the
-- documents, then by level and field.
SELECT d.DocID, f.xLevel, f.FolderDefID, f.RuleType, v.IndexFieldID AS FolderIndexFieldID,
       v.Value, v.ConfidenceVal, v.AutoIndexed
FROM BatchDocument d
JOIN DocumentFolderField v ON v.DocID = d.DocID
JOIN FolderIndexField i ON i.IndexFieldID = v.IndexFieldID
JOIN FolderDef f ON f.FolderDefID = i.FolderDefID
WHERE IFNULL(d.FolderID, 0) = 0
ORDER BY d.OrderNumber, f.xLevel, i.OrderNumber
