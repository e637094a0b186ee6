-- The administration objects of Galtarix.AbsDB: the site, the error log, document classes with
-- their index fields, validation plug-ins and their associations with document classes.

CREATE TABLE SiteInfo (
    SiteInfoID INTEGER PRIMARY KEY,
    SiteID INTEGER NOT NULL,
    SiteName TEXT NOT NULL,
    SiteGUID TEXT NOT NULL
);
-- A new installation is site 1 with a GUID of its own.
INSERT INTO SiteInfo (SiteInfoID, SiteID, SiteName, SiteGUID)
SELECT 1, 1, 'Site 1', '{' || substr(h, 1, 8) || '-' || substr(h, 9, 4) || '-' || substr(h, 13, 4) || '-' ||
       substr(h, 17, 4) || '-' || substr(h, 21) || '}'
FROM (SELECT upper(hex(randomblob(16))) AS h);

CREATE TABLE ErrorLog (
    ErrorLogID INTEGER PRIMARY KEY,
    LogTime TEXT NOT NULL DEFAULT (datetime('now', 'localtime')),
    LogType INTEGER NOT NULL,
    Module TEXT,
    LineNumber INTEGER,
    BatchID INTEGER,
    Error1 INTEGER,
    Error2 INTEGER,
    Error3 INTEGER,
    Message TEXT,
    Details TEXT,
    Stack TEXT
);

CREATE TABLE DocumentDef (
    DocumentDefID INTEGER PRIMARY KEY,
    Name TEXT NOT NULL
);

CREATE TABLE IndexField (
    IndexFieldID INTEGER PRIMARY KEY,
    DocumentDefID INTEGER NOT NULL REFERENCES DocumentDef,
    Name TEXT NOT NULL,
    OrderNumber INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE ValidationPlugIn (
    ValidationPlugInID INTEGER PRIMARY KEY,
    Name TEXT NOT NULL,
    SetupProgID TEXT,
    RuntimeProgID TEXT
);

CREATE TABLE ValidationPlugInAssoc (
    ValidationPlugInAssocID INTEGER PRIMARY KEY,
    DocumentDefID INTEGER NOT NULL REFERENCES DocumentDef,
    ValidationPlugInID INTEGER NOT NULL REFERENCES ValidationPlugIn,
    Name TEXT,
    RuntimeEventsCaught INTEGER NOT NULL DEFAULT 0,
    ProcessOnlyIndexFieldName TEXT,
    CustomStorageString TEXT
);
