-- The batch filters of the modules (015 converts the previous version's batch class filters into them).

-- The previous version's filters: a batch class that a user sees in a module (ProcessID).
CREATE TABLE IF NOT EXISTS BatchClassFilter (
    UserID TEXT NOT NULL,
    BatchClassName TEXT NOT NULL,
    ProcessID INTEGER NOT NULL,
    PRIMARY KEY (UserID, BatchClassName, ProcessID)
);

-- A user's named batch filter in a module: the filter's criteria as XML (013's BatchFilterControl).
CREATE TABLE IF NOT EXISTS BatchFilter (
    UserID TEXT NOT NULL,
    ProcessID INTEGER NOT NULL,
    FilterID TEXT NOT NULL,
    BatchFilter TEXT,
    PRIMARY KEY (UserID, ProcessID, FilterID)
);
