-- What an import (038's XML import) put into a batch, as the capture runtime's stand-in
-- (stubs/Galtarix.AscentCaptureModule) records it beside the batch's Batch row.

-- State: Open while the import runs (and after an import that failed and was kept), Ready once
-- the batch is closed and handed on.
CREATE TABLE ImportBatch (
    BatchID INTEGER PRIMARY KEY,
    UserID TEXT,
    Description TEXT,
    Priority INTEGER,
    State TEXT NOT NULL
);

-- ParentFolderID NULL: the folder lies directly under the batch.
CREATE TABLE ImportFolder (
    FolderID INTEGER PRIMARY KEY,
    ParentFolderID INTEGER,
    FolderClass TEXT
);

-- FolderID NULL: the document lies directly under the batch.
CREATE TABLE ImportDocument (
    DocID INTEGER PRIMARY KEY,
    FolderID INTEGER,
    FormType TEXT
);

-- DocID NULL: a loose page of the batch. ImageFile: the page's copy in the batch's image folder.
CREATE TABLE ImportPage (
    PageID INTEGER PRIMARY KEY,
    DocID INTEGER,
    ImageFile TEXT NOT NULL,
    OriginalFileName TEXT
);

-- Owner: Batch (a batch field), Total (an expected batch total), Folder or Document (an index
-- field; a field of a document's table also names the table and its row, from 1).
CREATE TABLE ImportField (
    FieldID INTEGER PRIMARY KEY,
    Owner TEXT NOT NULL,
    OwnerID INTEGER NOT NULL,
    TableName TEXT,
    RowNumber INTEGER,
    Name TEXT NOT NULL,
    Value TEXT
);
