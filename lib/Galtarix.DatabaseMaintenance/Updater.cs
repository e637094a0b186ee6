using System;
using Galtarix.IDorvolinDb;
using Galtarix.IKdoLib;

namespace Galtarix.DatabaseMaintenance
{
    /// <summary>
    /// Brings a system database of an earlier version up to this version's schema. The data layer
    /// gives an open database every schema file it has not had (bin\Sql\Admin\Schema), so what is
    /// left is to record the new version in DatabaseVars.
    /// </summary>
    public class Updater
    {
        /// <summary>The schema version of this release (DatabaseVars.DatabaseVersion, 100 for 10.0).</summary>
        public const int CurrentVersion = 100;

        private readonly KdoDatabase m_oDatabase;

        public Updater(KdoDatabase oDatabase)
        {
            m_oDatabase = oDatabase;
        }

        /// <summary>Updates a database of the given schema version; one of a later version than this one is an error.</summary>
        public void Update(DorvolinSchemaVersion oFrom)
        {
            int nFrom = (int)oFrom.DatabaseVersion;
            if (nFrom > CurrentVersion)
                throw new InvalidOperationException(string.Format("The database's schema version {0} is later than this version's ({1})", nFrom, CurrentVersion));
            if (nFrom == CurrentVersion)
                return;
            KdoCommand oCommand = m_oDatabase.GetNewCommand("UPDATE DatabaseVars SET DatabaseVersion = @Version WHERE DatabaseID = 1");
            oCommand.AddParameter("Version", CurrentVersion);
            oCommand.Execute();
        }
    }
}
