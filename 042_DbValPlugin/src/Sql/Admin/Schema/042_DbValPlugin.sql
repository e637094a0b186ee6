-- Registers the database validation plug-in (042) with the validation plug-in manager (024):
-- the classes that the Administration module (setup) and the Validation and Verification
-- modules (runtime) create by ProgID.
INSERT INTO ValidationPlugIn (Name, SetupProgID, RuntimeProgID)
VALUES ('Database Validation', 'DbValPlugin.DbValPluginSetup', 'DbValPlugin.DbValPluginRuntime');
