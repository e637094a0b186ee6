-- The ACIS profiles (site profiles) that list their batch classes and have none of this site.
SELECT p.Name FROM AcisProfile p
WHERE p.AllBatchClasses = 0
  AND NOT EXISTS (SELECT 1 FROM AcisProfileBatchClass c JOIN BatchDef d ON d.BatchDefID = c.BatchClassID WHERE c.ProfileID = p.ProfileID)
ORDER BY p.Name;
