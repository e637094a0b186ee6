-- The statistics the modules keep and the report viewer (046) reports and deletes: module launches,
-- the work of a module on a batch, batches, and documents by form type.

CREATE TABLE StatsModuleLaunch (
    StatsModuleLaunchID INTEGER PRIMARY KEY,
    ModuleName TEXT NOT NULL,
    StationID TEXT,
    UserID TEXT,
    StartDateTime TEXT NOT NULL,
    EndDateTime TEXT
);

CREATE TABLE StatsBatchModule (
    StatsBatchModuleID INTEGER PRIMARY KEY,
    BatchID INTEGER NOT NULL,
    ModuleName TEXT NOT NULL,
    StationID TEXT,
    UserID TEXT,
    StartDateTime TEXT NOT NULL,
    EndDateTime TEXT,
    PagesScanned INTEGER NOT NULL DEFAULT 0,
    PagesDeleted INTEGER NOT NULL DEFAULT 0,
    DocumentsCreated INTEGER NOT NULL DEFAULT 0,
    DocumentsDeleted INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE StatsBatch (
    StatsBatchID INTEGER PRIMARY KEY,
    BatchID INTEGER NOT NULL,
    BatchName TEXT,
    BatchClassName TEXT,
    StartDateTime TEXT NOT NULL,
    EndDateTime TEXT
);

CREATE TABLE StatsFormType (
    StatsFormTypeID INTEGER PRIMARY KEY,
    BatchID INTEGER NOT NULL,
    FormTypeName TEXT NOT NULL,
    Documents INTEGER NOT NULL DEFAULT 0,
    StartDateTime TEXT NOT NULL
);
