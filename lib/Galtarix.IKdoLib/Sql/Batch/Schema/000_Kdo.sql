-- A batch's database: the batch, its documents and folders, its folder classes with their index
-- fields, and the folder index values of each document and each folder.

CREATE TABLE Batch (
    BatchID INTEGER PRIMARY KEY,
    BatchDefID INTEGER NOT NULL,
    Name TEXT
);

-- FolderID NULL or 0: the document lies directly under the batch.
CREATE TABLE BatchDocument (
    DocID INTEGER PRIMARY KEY,
    FolderID INTEGER,
    OrderNumber INTEGER NOT NULL,
    Rejected INTEGER NOT NULL DEFAULT 0,
    Note TEXT
);

-- ParentFolderID NULL: the folder lies directly under the batch.
CREATE TABLE BatchFolder (
    FolderID INTEGER PRIMARY KEY,
    ParentFolderID INTEGER,
    FolderDefID INTEGER NOT NULL,
    OrderNumber INTEGER NOT NULL
);

-- A folder class, at its level of the folder tree (1 under the batch). RuleType: when a folder is
-- made or matched (1 the value must not be blank; 2, 3, 4 a unique value with a blank value taken
-- as an error, as a value or as a wildcard).
CREATE TABLE FolderDef (
    FolderDefID INTEGER PRIMARY KEY,
    Name TEXT NOT NULL,
    xLevel INTEGER NOT NULL,
    RuleType INTEGER NOT NULL
);

CREATE TABLE FolderIndexField (
    IndexFieldID INTEGER PRIMARY KEY,
    FolderDefID INTEGER NOT NULL REFERENCES FolderDef,
    Name TEXT NOT NULL,
    OrderNumber INTEGER NOT NULL
);

-- A document's values for the folder index fields of its folder classes.
CREATE TABLE DocumentFolderField (
    DocID INTEGER NOT NULL,
    IndexFieldID INTEGER NOT NULL,
    Value TEXT,
    ConfidenceVal INTEGER NOT NULL DEFAULT 0,
    AutoIndexed INTEGER NOT NULL DEFAULT 0,
    PRIMARY KEY (DocID, IndexFieldID)
);

CREATE TABLE FolderField (
    FolderID INTEGER NOT NULL,
    IndexFieldID INTEGER NOT NULL,
    Value TEXT,
    ConfidenceVal INTEGER NOT NULL DEFAULT 0,
    AutoIndexed INTEGER NOT NULL DEFAULT 0,
    PRIMARY KEY (FolderID, IndexFieldID)
);
