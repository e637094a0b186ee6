-- The primary central site of this remote site: the one its ACIS client connects to.
SELECT SiteGUID, SiteName, SiteURL FROM AcisCentralSite WHERE IsPrimary = 1
