-- The ACIS profiles of a central site and the remote sites they are assigned to.

-- The capture modules of the installation, in processing order; a profile routes each to a site.
CREATE TABLE ModuleDef (
    ModuleDefID INTEGER PRIMARY KEY,
    UniqueID TEXT NOT NULL UNIQUE,
    Name TEXT NOT NULL,
    Description TEXT
);
INSERT INTO ModuleDef (UniqueID, Name, Description) VALUES
    ('scan.exe', 'Scan', 'Scans or imports the pages of a batch.'),
    ('qc.exe', 'Quality Control', 'Checks and repairs the pages and documents of a batch.'),
    ('index.exe', 'Validation', 'Enters and validates the index fields of the documents.'),
    ('verify.exe', 'Verification', 'Verifies the index fields entered in Validation.'),
    ('release.exe', 'Export', 'Exports the documents and their index data.');

ALTER TABLE BatchDef ADD COLUMN Description TEXT;

-- SystemProfile (ProfileEnum): 0 a profile of the administrator's, 1 local processing (no
-- documents go to remote sites; no licences), 2 the default profile of new remote sites, 3 the
-- central site's own profile. Locations (ACIProcessLocationEnum): 0 the batch creation site, 1 the
-- central site, 2 a given site (routing) or the site where the error was found (rescan).
-- Intervals in seconds; a negative interval: never.
CREATE TABLE AcisProfile (
    ProfileID INTEGER PRIMARY KEY,
    Name TEXT NOT NULL UNIQUE COLLATE NOCASE,
    SystemProfile INTEGER NOT NULL DEFAULT 0,
    AllBatchClasses INTEGER NOT NULL DEFAULT 1,
    RescanLocation INTEGER NOT NULL DEFAULT 0,
    RetainImages INTEGER NOT NULL DEFAULT 1,
    CentralControl INTEGER NOT NULL DEFAULT 1,
    RSAPollingStart DATETIME NOT NULL DEFAULT '2000-01-01 00:00:00',
    RSAPollingInterval INTEGER NOT NULL DEFAULT 86400,
    RSARetryInterval INTEGER NOT NULL DEFAULT 300,
    RSARetryUpto INTEGER NOT NULL DEFAULT 3600,
    RSAStatusPollingInterval INTEGER NOT NULL DEFAULT 300
);
INSERT INTO AcisProfile (ProfileID, Name, SystemProfile) VALUES
    (1, 'Local Processing', 1), (2, 'Default Remote Site', 2), (3, 'Central Site', 3);

-- Where a module runs: BatchClassID 0 is the profile's routing, another a batch class's overriding
-- routing. A module without a row of the profile's routing runs at the batch creation site.
CREATE TABLE AcisProfileModule (
    ProfileID INTEGER NOT NULL,
    BatchClassID INTEGER NOT NULL,
    UniqueID TEXT NOT NULL,
    Location INTEGER NOT NULL,
    SiteGUID TEXT,
    PRIMARY KEY (ProfileID, BatchClassID, UniqueID)
);

-- The batch classes a profile lists (all of them when AllBatchClasses) and their rescan settings.
CREATE TABLE AcisProfileBatchClass (
    ProfileID INTEGER NOT NULL,
    BatchClassID INTEGER NOT NULL,
    RescanLocation INTEGER NOT NULL,
    RetainImages INTEGER NOT NULL,
    PRIMARY KEY (ProfileID, BatchClassID)
);

-- The feature licences each licensed remote site of a profile takes, and their number.
CREATE TABLE AcisProfileFeatureLicense (
    ProfileID INTEGER NOT NULL,
    LicenseID INTEGER NOT NULL,
    LicenseName TEXT NOT NULL,
    Count INTEGER NOT NULL,
    PRIMARY KEY (ProfileID, LicenseID)
);

-- The limits a profile sets on the use of volume licences (negative: no limit).
CREATE TABLE AcisProfileVolumeLimit (
    ProfileID INTEGER NOT NULL,
    LicenseID INTEGER NOT NULL,
    Period INTEGER NOT NULL,
    PeriodicLimit INTEGER NOT NULL,
    AbsoluteLimit INTEGER NOT NULL,
    PRIMARY KEY (ProfileID, LicenseID)
);

-- The order in which a profile's remote sites turn to the alternate central sites (negative:
-- automatic choice, the same order kept).
CREATE TABLE AcisProfileSitePriority (
    ProfileID INTEGER NOT NULL,
    SiteGUID TEXT NOT NULL,
    Priority INTEGER NOT NULL,
    PRIMARY KEY (ProfileID, SiteGUID)
);

-- The remote sites of this central site (the ACI service enters them when they first connect).
CREATE TABLE AcisRemoteSite (
    SiteGUID TEXT PRIMARY KEY,
    SiteName TEXT NOT NULL,
    ProfileID INTEGER NOT NULL DEFAULT 2,
    HasLicensesAssigned INTEGER NOT NULL DEFAULT 0,
    LastDownloadStart DATETIME
);

-- The profile a new remote site gets (AcisOption): 0 the default remote site profile, 1 local
-- processing, 2 the default one when the licences suffice, else local processing, 3 none: the site
-- waits for the administrator.
CREATE TABLE AcisOption (
    AcisOptionID INTEGER PRIMARY KEY CHECK (AcisOptionID = 1),
    NewRemoteSiteRule INTEGER NOT NULL
);
INSERT INTO AcisOption (AcisOptionID, NewRemoteSiteRule) VALUES (1, 0);
