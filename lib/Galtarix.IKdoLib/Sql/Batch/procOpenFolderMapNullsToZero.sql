SELECT FolderID, IFNULL(ParentFolderID, 0) AS ParentFolderID, FolderDefID, OrderNumber
FROM BatchFolder ORDER BY IFNULL(ParentFolderID, 0), FolderID, OrderNumber
