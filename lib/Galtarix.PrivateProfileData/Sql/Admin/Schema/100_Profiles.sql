-- User profiles, groups and rights of Galtarix.PrivateProfileData, in the admin database.
-- A fresh database holds the administrator "Admin" (no password) with the
-- Administration right, which gives every right, and the built-in groups Everyone and None.

-- Users (IsGroup = 0) and groups (IsGroup = 1) share one key space: rights are given to either.
-- Password: "salt:SHA-256" of the password, NULL for none. Special: 1 the administrator,
-- 2 Everyone (every user is a member), 3 None ("no default group").
CREATE TABLE IF NOT EXISTS Profile (
    ProfileKey INTEGER PRIMARY KEY AUTOINCREMENT,
    IsGroup INTEGER NOT NULL DEFAULT 0,
    UserID TEXT UNIQUE COLLATE NOCASE,
    Name TEXT NOT NULL COLLATE NOCASE,
    Description TEXT,
    Password TEXT,
    ReadOnly INTEGER NOT NULL DEFAULT 0,
    Linked INTEGER NOT NULL DEFAULT 0,
    DomainID INTEGER NOT NULL DEFAULT 0,
    SID TEXT,
    Connected INTEGER NOT NULL DEFAULT 1,
    IsTemp INTEGER NOT NULL DEFAULT 0,
    Special INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS ProfileMember (
    GroupKey INTEGER NOT NULL,
    UserKey INTEGER NOT NULL,
    PRIMARY KEY (GroupKey, UserKey)
);

-- A right: the item RightID of the rights table TableType (1 modules, 2 batch classes,
-- 3 document classes), given to a profile.
CREATE TABLE IF NOT EXISTS ProfileRights (
    ProfileKey INTEGER NOT NULL,
    TableType INTEGER NOT NULL,
    RightID TEXT NOT NULL,
    PRIMARY KEY (ProfileKey, TableType, RightID)
);

-- The items of each rights table that rights can be given on.
CREATE TABLE IF NOT EXISTS ProfileRightItem (
    TableType INTEGER NOT NULL,
    RightID TEXT NOT NULL,
    Name TEXT,
    Description TEXT,
    Deleted INTEGER NOT NULL DEFAULT 0,
    PRIMARY KEY (TableType, RightID)
);

-- The group that gets the right on each new item of a rights table.
CREATE TABLE IF NOT EXISTS ProfileDefaultGroup (
    TableType INTEGER PRIMARY KEY,
    GroupKey INTEGER NOT NULL
);

CREATE TABLE IF NOT EXISTS ProfileDomain (
    DomainID INTEGER PRIMARY KEY,
    Name TEXT NOT NULL,
    SID TEXT,
    IsLocal INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS ProfileSetting (
    Name TEXT PRIMARY KEY,
    Value INTEGER
);

INSERT OR IGNORE INTO Profile (ProfileKey, IsGroup, UserID, Name, Description, ReadOnly, Special) VALUES
    (1, 0, 'Admin', 'Administrator', 'Built-in administrator', 1, 1),
    (2, 1, NULL, 'Everyone', 'Every user', 1, 2),
    (3, 1, NULL, 'None', 'No default group', 1, 3);
INSERT OR IGNORE INTO ProfileRights (ProfileKey, TableType, RightID) VALUES (1, 1, '1');
INSERT OR IGNORE INTO ProfileRightItem (TableType, RightID, Name, Description) VALUES
    (1, '1', 'Administration', 'Every right'),
    (1, '6', 'Report Viewer', 'Run the report viewer'),
    (2, '1', 'View', 'View the batch classes'),
    (2, '2', 'Administer', 'Administer the batch classes'),
    (3, '1', 'View', 'View the document classes'),
    (3, '2', 'Administer', 'Administer the document classes');
INSERT OR IGNORE INTO ProfileDefaultGroup (TableType, GroupKey) VALUES (2, 2), (3, 2);
INSERT OR IGNORE INTO ProfileDomain (DomainID, Name, IsLocal) VALUES (0, 'Local', 1);
INSERT OR IGNORE INTO ProfileSetting (Name, Value) VALUES ('EnableUserProfiles', 1), ('EnableSingleSignOn', 0);
