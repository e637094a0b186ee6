namespace Galtarix.IDorvolinDb
{
    /// <summary>The product versions whose databases the layer opens. Some parts spell one value differently.</summary>
    public enum ACVersionsEnum
    {
        IKFXDB_VERSION_NONE = 0,
        AC_70 = 1,
        ACVersion7 = AC_70,
        AC_75 = 2,
        AC_80 = 3,
        AC_90 = 4,
        AC_100 = 5,
        CURRENT = 6,
    }

    /// <summary>The format of a database, as the number that DatabaseVars.DatabaseVersion holds (90 for 9.0).</summary>
    public enum DorvolinDatabaseVersion
    {
    }

    /// <summary>The schema a database was made with, read from its DatabaseVars row.</summary>
    public class DorvolinSchemaVersion
    {
        private readonly DorvolinDatabaseVersion m_eDatabaseVersion;

        public DorvolinSchemaVersion(DorvolinDatabaseVersion eDatabaseVersion)
        {
            m_eDatabaseVersion = eDatabaseVersion;
        }

        public DorvolinDatabaseVersion DatabaseVersion
        {
            get { return m_eDatabaseVersion; }
        }
    }

    /// <summary>The database configuration of the installation.</summary>
    public interface IDorvolinConfig
    {
        /// <summary>Unlocks the stored credentials; any value is taken.</summary>
        string Password { set; }
        /// <summary>True when batches are stored in the system database, false for one database per batch.</summary>
        bool BatchStorageOption { get; }
        bool IsDBMSSqlServer { get; }
    }
}
