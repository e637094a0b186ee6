-- Upgrades the filter flags of the batches that the Transformation modules (KTM) process. Those
-- modules, and a batch catalog with such flags, are not in this system database: there is
-- nothing to upgrade, and the procedure changes nothing.
SELECT 0;
