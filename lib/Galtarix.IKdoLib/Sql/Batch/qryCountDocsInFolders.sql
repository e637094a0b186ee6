SELECT FolderID, COUNT(*) AS DocCount FROM BatchDocument WHERE IFNULL(FolderID, 0) <> 0 GROUP BY FolderID
