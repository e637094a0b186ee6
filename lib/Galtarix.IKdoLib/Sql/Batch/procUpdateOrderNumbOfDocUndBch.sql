-- Numbers the documents still directly under the batch from 1, starting with the one at
-- lCurrentOrderNumber.
UPDATE BatchDocument SET OrderNumber = OrderNumber - @lCurrentOrderNumber + 1
WHERE IFNULL(FolderID, 0) = 0 AND OrderNumber >= @lCurrentOrderNumber
