-- The central sites of the ACIS configuration: the primary one (IsPrimary = 1) and the alternate
-- sites a remote site may switch to. SiteGUID in braces, upper case, as SiteInfo.SiteGUID.
CREATE TABLE AcisCentralSite (
    SiteGUID TEXT PRIMARY KEY,
    SiteName TEXT NOT NULL,
    SiteURL TEXT NOT NULL,
    IsPrimary INTEGER NOT NULL DEFAULT 0
);
