// Stand-in for the ACI service's remoting objects of the internet server (in ACISrvc.dll), which
// are not in this repository. IACIServer answers the operations that the remote sites' client (055)
// sends for this suite's callers: a remote site's feature activation, asked of this central site's
// licence client (the licence server refuses it); a lookup (017) on this site's data source; this
// site's information (its site row, station, version, culture); a file's parts under the server
// path, or a whole file under a path given; a TID's status from the upload folders (uploaded and not
// acted on: NotStarted; not there: error 8005). Any other operation ends in an ACIServerException
// that names it. IACIServerInstall runs the installer's (002) calls on the system database: a
// transaction, rows written, a table's row count; and gives the errors and warnings met since the
// last check. Errors also go to the host's capture log, warnings to its event log.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACIS.IISForwarder;
using Galtarix.ACService;
using Galtarix.DBLookup;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;

namespace Galtarix.ACIS.ACIService
{
    public class AciServer : MarshalByRefObject, IACIServer
    {
        private const string cm_strModule = "ACISrvc";
        private const int cm_nPartSize = 65536;
        private const int cm_nTidStatusUncertain = 8005;   // what 055 takes for a TID that does not exist
        private readonly IServiceUtil m_oUtil;
        private readonly List<string> m_oErrors = new List<string>();
        private readonly List<string> m_oWarnings = new List<string>();
        private DBLookupMgr m_oLookup = NewLookup();

        public AciServer(IServiceUtil oUtil)
        {
            m_oUtil = oUtil;
        }

        public Exception Execute(ACIClientOperationsEnum eOperation, object[] aoArgs, ref object oReturn, ref object[] aoRefArgs)
        {
            try
            {
                switch (eOperation)
                {
                    case ACIClientOperationsEnum.GetFeatureActivation:
                        int nChallenge = (int)aoArgs[1];
                        using (LicClientConnection oLicence = new LicClientConnection())
                        {
                            oLicence.Init(cm_strModule);
                            oReturn = oLicence.GetRemoteActivationCode(((IACIRemoteInfo)aoArgs[0]).SiteGuid.ToString("B").ToUpperInvariant(),
                                WithDatabase(oDb => SiteRow(oDb).get_FieldValueString("SiteGUID")), ref nChallenge);
                        }
                        aoRefArgs = new object[] { nChallenge };
                        break;
                    case ACIClientOperationsEnum.Lookup:
                        oReturn = m_oLookup.Lookup((string)aoArgs[0], (string)aoArgs[1]);
                        break;
                    case ACIClientOperationsEnum.GetCentralSiteInfo:
                        oReturn = WithDatabase(oDb =>
                        {
                            KdoRecordset oSite = SiteRow(oDb);
                            int nSchema = (int)oDb.ReadSchemaVersion().DatabaseVersion;   // the data layer keeps one for all its databases
                            return new ACIRemoteInfo(oSite.get_FieldValueString("SiteName"), new Guid(oSite.get_FieldValueString("SiteGUID")),
                                oSite.get_FieldValueLong("SiteID"), AscentInfo.StationID, AscentInfo.ProductVersion, nSchema, nSchema, CultureInfo.CurrentCulture.Name);
                        });
                        break;
                    case ACIClientOperationsEnum.GetFilePart:
                        oReturn = FilePart(AscentInfo.ServerPath, (string)aoArgs[1], (DateTime)aoArgs[2], (long)aoArgs[3], cm_nPartSize);
                        break;
                    case ACIClientOperationsEnum.GetFileFromPath:
                        oReturn = FilePart((string)aoArgs[1], (string)aoArgs[2], (DateTime)aoArgs[3], 0, int.MaxValue);
                        break;
                    case ACIClientOperationsEnum.GetTIDStatus:
                        oReturn = TidStatus(((IACIRemoteInfo)aoArgs[0]).SiteGuid, (Guid)aoArgs[1]);
                        break;
                    default:
                        throw Error((int)ACIServerExceptionsEnum.UnsupportedAction, "The central site does not serve the operation " + eOperation + ".");
                }
                return null;
            }
            catch (Exception e)
            {
                return Failed(e);
            }
        }

        /// <summary>After a replication: the lookups cached so far are dropped.</summary>
        public void ChangeNotified()
        {
            m_oLookup = NewLookup();
        }

        private static DBLookupMgr NewLookup()
        {
            DBLookupMgr oLookup = new DBLookupMgr();
            oLookup.Init(true);   // on the server: its service cache settings
            return oLookup;
        }

        internal static T WithDatabase<T>(Func<KdoDatabase, T> fnWork)
        {
            KdoDatabase oDatabase = new KdoDatabase();
            oDatabase.Open();
            try
            {
                return fnWork(oDatabase);
            }
            finally
            {
                oDatabase.Close();
            }
        }

        private static KdoRecordset SiteRow(KdoDatabase oDatabase)
        {
            return oDatabase.OpenRecordset("SELECT * FROM SiteInfo WHERE SiteInfoID = 1");
        }

        /// <summary>The part of a file from lStart when the file changed after dtmModified; null when it did not.</summary>
        private static ACIFilePart FilePart(string strFolder, string strRelativeFile, DateTime dtmModified, long lStart, int nMaxSize)
        {
            FileInfo oFile = new FileInfo(Path.Combine(strFolder, strRelativeFile));
            if (!oFile.Exists)
                throw Error((int)ACIServerExceptionsEnum.FileNotFound, "There is no file " + oFile.FullName + ".");
            if (oFile.LastWriteTimeUtc <= dtmModified.ToUniversalTime())
                return null;
            using (FileStream oStream = oFile.OpenRead())
            {
                oStream.Position = lStart;
                return new ACIFilePart(new BinaryReader(oStream).ReadBytes(nMaxSize), oFile.LastWriteTimeUtc, oFile.Length);
            }
        }

        private static ACITransferStatusEnum TidStatus(Guid oSite, Guid oTid)
        {
            foreach (string strUploads in new Config().Uploads().Values)
            {
                string strSite = Path.Combine(strUploads, oSite.ToString("B").ToUpperInvariant());
                if (Directory.Exists(strSite))
                    foreach (string strUpload in Directory.GetDirectories(strSite))
                    {
                        Guid oUpload;
                        if (Guid.TryParse(Path.GetFileName(strUpload), out oUpload) && oUpload == oTid)
                            return ACITransferStatusEnum.NotStarted;
                    }
            }
            throw Error(cm_nTidStatusUncertain, "The site " + oSite.ToString("B") + " has uploaded no TID " + oTid.ToString("B") + " here.");
        }

        private static ACIServerException Error(int nError, string strMessage)
        {
            return new ACIServerException(new DorvolinException(cm_strModule, nError, strMessage), strMessage, null);
        }

        /// <summary>An error met: logged, kept for the installer's check and given back as the server's exception.</summary>
        internal ACIServerException Failed(Exception e)
        {
            ACIServerException oError = e as ACIServerException ?? new ACIServerException(e, e.Message, null);
            m_oUtil.WriteCaptureLogEntry(cm_strModule, 0, 0, oError.Error, 0, 0, oError.Message, "", oError.StackTrace);
            lock (m_oErrors)
                m_oErrors.Add(oError.Message);
            return oError;
        }

        /// <summary>A request refused at the web handlers: logged and kept for the installer's check.</summary>
        internal void Warning(string strMessage)
        {
            m_oUtil.WriteEventLogEntryWarning(strMessage);
            lock (m_oWarnings)
                m_oWarnings.Add(strMessage);
        }

        /// <summary>The errors (or warnings) met since the last check.</summary>
        internal string[] Take(bool bErrors)
        {
            List<string> oLog = bErrors ? m_oErrors : m_oWarnings;
            lock (oLog)
            {
                string[] astrNew = oLog.ToArray();
                oLog.Clear();
                return astrNew;
            }
        }

        public override object InitializeLifetimeService()
        {
            return null;   // as long as the service runs
        }
    }

    public class AciServerInstall : MarshalByRefObject, IACIServerInstall
    {
        private readonly AciServer m_oServer;
        private KdoDatabase m_oTransaction;   // the system database while the installer's transaction is open

        public AciServerInstall(AciServer oServer)
        {
            m_oServer = oServer;
        }

        public void BeginTransaction()
        {
            Run(() =>
            {
                if (m_oTransaction != null)
                    throw new InvalidOperationException("A transaction of the installer is open already.");
                KdoDatabase oDatabase = new KdoDatabase();
                oDatabase.Open();
                oDatabase.BeginTransaction();
                return m_oTransaction = oDatabase;
            });
        }

        public void CommitTransaction()
        {
            Run(() => End(true));
        }

        public void RollbackTransaction()
        {
            Run(() => End(false));
        }

        private KdoDatabase End(bool bCommit)
        {
            KdoDatabase oDatabase = m_oTransaction ?? throw new InvalidOperationException("No transaction of the installer is open.");
            m_oTransaction = null;
            try
            {
                if (bCommit)
                    oDatabase.CommitTransaction();
                else
                    oDatabase.RollbackTransaction();
            }
            finally
            {
                oDatabase.Close();
            }
            return oDatabase;
        }

        /// <summary>Each value of oData is a row of the table strSourceName: its columns with their values.</summary>
        public void WriteAciData(string strSourceName, IACIProperties oData)
        {
            Run(() => InDatabase(oDatabase =>
            {
                KdoRecordset oTable = oDatabase.OpenTableForInsert(strSourceName);
                for (int i = 0; i < oData.Count; i++)
                {
                    IACIProperties oRow = (IACIProperties)oData.GetValue(i);
                    oTable.AddNew();
                    for (int j = 0; j < oRow.Count; j++)
                        oTable.set_FieldValue(oRow.GetKey(j), oRow.GetValue(j));
                    oTable.Update();
                }
                return oData;
            }));
        }

        public long TableRecordCount(string strTableName)
        {
            return Run(() => InDatabase(oDatabase => (long)oDatabase.OpenTable(strTableName).RowCount));
        }

        public string[] CheckServiceForErrors()
        {
            return m_oServer.Take(true);
        }

        public string[] CheckServiceForWarnings()
        {
            return m_oServer.Take(false);
        }

        /// <summary>The work in the open transaction, else on the system database opened for it.</summary>
        private T InDatabase<T>(Func<KdoDatabase, T> fnWork)
        {
            return m_oTransaction != null ? fnWork(m_oTransaction) : AciServer.WithDatabase(fnWork);
        }

        private T Run<T>(Func<T> fnWork)
        {
            try
            {
                return fnWork();
            }
            catch (Exception e)
            {
                throw m_oServer.Failed(e);
            }
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
