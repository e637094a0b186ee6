-- The ACI client's polling settings at a remote site (019's Client), at most one row: how often it
-- polls its central site, from when, how often and how long it retries a failed connection, how
-- often it asks for the status of sent batches (intervals in seconds; a negative interval: never),
-- whether the central site controls them, and the interactive status-poll interval. The RSA
-- columns stay NULL until the site has polling settings from its central site.
CREATE TABLE AcisPollingSettings (
    AcisPollingSettingsID INTEGER PRIMARY KEY CHECK (AcisPollingSettingsID = 1),
    CentralControl INTEGER,
    RSAPollingStart DATETIME,
    RSAPollingInterval INTEGER,
    RSARetryInterval INTEGER,
    RSARetryMax INTEGER,
    RSAStatusPollingInterval INTEGER,
    InteractivePollingInterval INTEGER NOT NULL DEFAULT 0
);
