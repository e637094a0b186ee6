-- The site's queues, each keyed to the site by its SiteGUID (044 re-keys them to a new site).
CREATE TABLE IF NOT EXISTS Queue (
    QueueID INTEGER PRIMARY KEY,
    SiteGUID TEXT
);
