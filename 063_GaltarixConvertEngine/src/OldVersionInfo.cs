/*
 * Opens the capture database left by an earlier installation and records the version it was
 * upgraded from, its schema version and the backup folder for that version. OpenDatabase runs the
 * sequence: it creates a database object carrying the password, reads the previous version from
 * the configuration XML, opens the database by the old batch-catalog path or the normal path, then
 * reads the schema version and works out the backup folder. The protected virtual steps let
 * subclasses replace config reading, database creation and opening. If any step after creation
 * throws, the database object is released and the exception is rethrown.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.IO;
using Galtarix.RENLETEC;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Xml;
using Galtarix.ACConfiguration;
using Galtarix.IDorvolinDb;
using Galtarix.IKdoLib;

namespace Galtarix.ConvertEngine
{
    public class OldVersionInfo
    {
        private string m_strCaptureFolder;
        protected string m_strPassword;
        private string m_strFolder;
        private ACVersionsEnum m_eVersion;
        private KdoDatabase m_oDatabase;
        protected DorvolinSchemaVersion m_oSchemaVersion;
        /// <summary>
        /// Only 8.0 and 9.0 have backup subfolders here, so LookupBackupFolder throws for every
        /// other version.
        /// </summary>
        private Dictionary<ACVersionsEnum, string> m_oVersionFolders = new Dictionary<ACVersionsEnum, string>();

        public OldVersionInfo(string strCaptureFolder, string strPassword)
        {
            m_strCaptureFolder = strCaptureFolder;
            m_strPassword = strPassword;
            m_oVersionFolders.Add(ACVersionsEnum.AC_80, "Capture8");
            m_oVersionFolders.Add(ACVersionsEnum.AC_90, "Capture9");
        }

        public KdoDatabase OpenDatabase()
        {
            // Creation runs outside the try, so a failure here leaves nothing for CleanupDatabase
            // to release.
            m_oDatabase = CreateDatabase(m_strPassword);
            // Delegate to the appropriate method.
            try
            {
                Version = LookupPreviousVersion();
                switch (Version)
                {
                    // The 7.x versions are opened through the capture folder rather than by a
                    // plain Open.
                    case ACVersionsEnum.AC_70:
                    case ACVersionsEnum.AC_75:
                        OpenOld();
                        break;
                    default:
                        OpenExisting();
                        break;
                }

                SchemaVersion = LookupSchemaVersion();
                // This step runs last and throws for versions with no folder mapping, such as 7.0
                // or CURRENT. With the shown mapping, only a previous version of 8.0 or 9.0 gets
                // past it.
                Folder = LookupBackupFolder();
            }
            catch (Exception)
            {
                // The object is released before rethrowing, so a failed call hands no half-opened
                // database back to the caller.
                CleanupDatabase();
                throw;
            }
            return m_oDatabase;
        }

        /// <summary>
        /// Finds which version this one is an upgrade of.
        /// </summary>
        protected virtual ACVersionsEnum LookupPreviousVersion()
        {
            // We use the ACConfig API.
            
            string configString = ReadACConfig();
            DataElement config = new DataElement();
            config.SetXmlString(configString);

            // <PreviousVersion> element
            DataElement previous = config.FindChildElementByName("PreviousVersion");
            // A missing PreviousVersion element leaves the string empty, which maps to CURRENT.
            string versionString = string.Empty;
            if (previous != null)
            {
                versionString = previous.ElementText;
            }

            // Matching is by exact text, so "8" or "8.00" finds no case and also yields CURRENT.
            switch (versionString)
            {
                case "7.0":
                    return ACVersionsEnum.AC_70;
                case "7.5":
                    return ACVersionsEnum.AC_75;
                case "8.0":
                    return ACVersionsEnum.AC_80;
                case "9.0":
                    return ACVersionsEnum.AC_90;
                case "10.0":
                    return ACVersionsEnum.AC_100; 
            }

            return ACVersionsEnum.CURRENT;
        }

        protected virtual string ReadACConfig()
        {
            ACConfig config = new ACConfig();
            config.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath);
            string configString = config.Read();
            return configString;
        }

        public string Folder
        {
            get { return m_strFolder; }
            set { m_strFolder = value; }
        }

        public ACVersionsEnum Version
        {
            get { return m_eVersion; }
            set { m_eVersion = value; }
        }

        public DorvolinDatabaseVersion DatabaseVersion
        {
            get { return m_oSchemaVersion.DatabaseVersion; }
        }

        public DorvolinSchemaVersion SchemaVersion
        {
            get { return m_oSchemaVersion; }
            set { m_oSchemaVersion = value; }
        }

        protected virtual KdoDatabase CreateDatabase(string strPassword)
        {
            KdoDatabase oDatabase = new KdoDatabase();
            oDatabase.ActivatePassword = strPassword;
            return oDatabase;
        }

        protected virtual void OpenExisting()
        {
            m_oDatabase.Open();
        }

        protected virtual void OpenOld()
        {
            // Old versions need the capture folder to locate their batch catalog.
            m_oDatabase.OpenOldBatchCat(m_strCaptureFolder);
        }

        protected virtual DorvolinSchemaVersion LookupSchemaVersion()
        {
            return m_oDatabase.ReadSchemaVersion();
        }

        protected virtual bool FolderExists(string strFolder)
        {
            return Directory.Exists(strFolder);
        }

        protected virtual void CleanupDatabase()
        {
            // The object is released only when it is a COM object; a plain managed object is left
            // alone.
            if (Marshal.IsComObject(m_oDatabase))
                Marshal.ReleaseComObject(m_oDatabase);
        }

        protected string LookupBackupFolder()
        {
            if (m_oVersionFolders.ContainsKey(m_eVersion))
            {
                // For example, capture folder C:\Capture with AC_80 gives "C:\Capture\Capture8\",
                // always with a trailing backslash.
                return Path.Combine(m_strCaptureFolder, m_oVersionFolders[m_eVersion]) + "\\";
            }
            else
            {
                throw new InvalidOperationException(Resources.strUnsupportedVersion);
            }
        }
    }
}
