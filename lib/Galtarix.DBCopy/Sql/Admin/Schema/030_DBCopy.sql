-- The tables of Galtarix.DBCopy in the system database.

-- One row per batch class: the BatchDef row it is edited in (OriginalBatchDefID), the copy made
-- when it was last published (PublishedBatchDefID, NULL before), its name, and whether it is deleted.
CREATE TABLE IF NOT EXISTS BatchDefID (
    OriginalBatchDefID INTEGER PRIMARY KEY,
    PublishedBatchDefID INTEGER,
    Name TEXT NOT NULL,
    LastPublished TEXT,
    Deleted INTEGER NOT NULL DEFAULT 0
);


-- A row of an imported object that names a row (by name) that was not here yet, as XML: say a site
-- profile's batch class, which an import adds after the profiles. It is added when that row comes.
CREATE TABLE IF NOT EXISTS DBCopyPendingRow (
    TableName TEXT NOT NULL,
    ParentKey INTEGER,
    RowXml TEXT NOT NULL
);
