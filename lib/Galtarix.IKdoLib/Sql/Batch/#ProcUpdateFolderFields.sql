-- Gives a new folder a row for each index field of its folder class.
INSERT INTO FolderField (FolderID, IndexFieldID, Value)
SELECT @FolderID, IndexFieldID, '' FROM FolderIndexField WHERE FolderDefID = @FolderDefID
