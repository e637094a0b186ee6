-- The system database's own tables: its version, the batch classes with their release setups and
-- custom properties, the ID translations of moved batch classes, the error log, the site.

CREATE TABLE DatabaseVars (
    DatabaseID INTEGER PRIMARY KEY,
    DatabaseVersion INTEGER NOT NULL,   -- the product version of the schema, 100 for 10.0
    ServicePackNum INTEGER NOT NULL DEFAULT 0
);
INSERT INTO DatabaseVars (DatabaseID, DatabaseVersion) VALUES (1, 100);

CREATE TABLE BatchDef (
    BatchDefID INTEGER PRIMARY KEY,
    Name TEXT NOT NULL,
    ImageDir TEXT
);

CREATE TABLE ReleaseSetup (
    ReleaseSetupID INTEGER PRIMARY KEY,
    BatchDefID INTEGER NOT NULL REFERENCES BatchDef,
    Name TEXT,
    ConnectString TEXT,
    ReleaseDir TEXT,
    TextFileDir TEXT,
    GaltarixPDFDir TEXT
);

CREATE TABLE CustomProperty (
    CustomPropertyID INTEGER PRIMARY KEY,
    ReleaseSetupID INTEGER NOT NULL REFERENCES ReleaseSetup,
    Name TEXT NOT NULL,
    Value TEXT,
    PathSubstitution INTEGER NOT NULL DEFAULT 0   -- 1: the value is a path, checked when substituted
);

-- An ID a batch class's row had at its source site (OriginalID) and the one it has here (NewID).
CREATE TABLE AcisIdMap (
    AcisIdMapID INTEGER PRIMARY KEY,
    BatchDefGUID TEXT NOT NULL,
    TableName TEXT NOT NULL,
    ColumnName TEXT NOT NULL,
    OriginalID INTEGER NOT NULL,
    NewID INTEGER NOT NULL
);
CREATE INDEX AcisIdMap_BatchDefGUID ON AcisIdMap (BatchDefGUID);
