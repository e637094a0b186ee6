SELECT * FROM BatchDocument WHERE IFNULL(FolderID, 0) = 0 ORDER BY OrderNumber
