/*
 * Gathers diagnostic facts about the local machine and prints them as titled sections to the
 * console and, when the product's local path is known, to a log file under its Logs folder. Main
 * builds one instance and calls OutputACSysInfo, which opens the string resources and log, runs
 * the sections in a fixed order and closes the log in a finally block. Every section writes
 * through WriteLine, so the console and log get the same text. The resource manager and log writer
 * are instance state set by Open. Each section except the adapter and data-provider ones passes
 * its text through ReplaceProductTokens.
 */
using System;
using System.Collections;
using System.IO;
using System.Resources;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Management;
using System.Text;
using System.Security;
using Microsoft.Win32;

using Galtarix.RENLETEC.ACLicClnt;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Error;
using Galtarix.DorvolinDb;


namespace Galtarix.ACSysInfo
{
    /// <summary>
    /// Console entry point and report writer; all sections assume Open has already run, because
    /// they read section titles from m_oStrResMgr without a null check.
    /// </summary>
    class ACSysInfo
    {
        private static readonly String cm_strResourceName = "ACSysInfo.ACSysInfoStrings";

        /// <summary>
        /// Folder created under the product's local path to hold the log; the log is replaced on
        /// every run.
        /// </summary>
        private static readonly String cm_strLogFolder = "Logs";
        private static readonly String cm_strMDACRegKey = @"SOFTWARE\Microsoft\DataAccess";
        private static readonly String cm_strMDACRegValue = @"FullInstallVer";
        private static readonly String cm_strLogFileName = "ACSysInfo.log";
        private static readonly String cm_strSectionSeparator = "====================";

        private ResourceManager m_oStrResMgr;
        /// <summary>
        /// Null when there is no local path or the log could not be created; WriteLine then writes
        /// to the console only.
        /// </summary>
        private StreamWriter m_oLogStreamWriter;

        [STAThread]
        static void Main(string[] args)
        {
            // Registered before any work, so an exception that escapes the sections' own handlers
            // is still reported on the console.
            AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(AppUnhandledException);

            ACSysInfo oACSysInfo = new ACSysInfo();

            oACSysInfo.OutputACSysInfo();
        }

        public void OutputACSysInfo()
        {
            try
            {
                // Must come first: the section methods call m_oStrResMgr.GetString directly, and
                // WriteLine only copies to the log once the writer exists.
                Open();

                OutputHeader();
                OutputNetworkAdapters();
                OutputServices();
                OutputSystemComponents();
                OutputAscentConnections();
                OutputDataProviders();
            }
            catch (Exception exception)
            {
                WriteLine("");

                if (m_oStrResMgr != null)
                {
                    String strException = m_oStrResMgr.GetString("ExceptionPrompt");
                    WriteLine(strException);
                }

                WriteLine(exception.Message);
            }
            finally
            {
                // Runs even after a failure, so text already written reaches the log file.
                Close();
            }
        }

        void Open()
        {
            if (m_oStrResMgr == null)
            {
                m_oStrResMgr = new ResourceManager(cm_strResourceName,
                                                   Assembly.GetExecutingAssembly());
            }

            // File.CreateText truncates an existing file, so each run's log holds only that run's
            // output.
            if (m_oLogStreamWriter == null)
            {
                try
                {
                    String strLogPath;
                    String strLogFileName;
                    String ascentLocalPath = AscentInfo.LocalPath;

                    // With no local path the report goes to the console only and no folder is
                    // created.
                    if (ascentLocalPath != null)
                    {
                        strLogPath = System.IO.Path.Combine(ascentLocalPath, cm_strLogFolder);
                        if (!System.IO.Directory.Exists(strLogPath))
                        {
                            System.IO.Directory.CreateDirectory(strLogPath);
                        }

                        strLogFileName = System.IO.Path.Combine(strLogPath, cm_strLogFileName);

                        m_oLogStreamWriter = System.IO.File.CreateText(strLogFileName);
                    }
                }
                catch (Exception exception)
                {
                    WriteLine("");

                    if (m_oStrResMgr != null)
                    {
                        String strException = m_oStrResMgr.GetString("LogOpenError");
                        WriteLine(strException);
                    }

                    WriteLine(exception.Message);
                }
            }
        }

        void Close()
        {
            if (m_oLogStreamWriter != null)
            {
                m_oLogStreamWriter.Close();
            }
        }

        void OutputHeader()
        {
        	// Version data comes from the file of the executable's first module rather than from
        	// assembly attributes.
        	Module oModule = Assembly.GetExecutingAssembly().GetModules()[0];
			FileVersionInfo oFileVersionInfo = FileVersionInfo.GetVersionInfo( oModule.FullyQualifiedName );
			String strHeader;

        	strHeader = oModule.Name + " - " + oFileVersionInfo.ProductName + " "
						+ oFileVersionInfo.ProductVersion;
			// The literal product name and abbreviation are turned into tokens and then expanded
			// again, so the header shows whatever ReplaceProductTokens supplies for them.
			WriteLine( DorvolinResourceManager.ReplaceProductTokens( strHeader.Replace( "Galtarix Capture", "{ProductName}" ).Replace( "KCN", "{ProductAbbreviation}N" ) ) );
			WriteLine( DorvolinResourceManager.ReplaceProductTokens( oFileVersionInfo.FileDescription.Replace( "Galtarix Capture", "{ProductName}" ).Replace( "KCN", "{ProductAbbreviation}N" ) ) );

			String strCopyright = oFileVersionInfo.LegalCopyright;
			// Replace the copyright character, which the console may not show, with "(c)"
			if( strCopyright.IndexOf( '\u00A9' ) >= 0 )
				strCopyright = strCopyright.Replace( "\u00A9", "(c)" );

			WriteLine( DorvolinResourceManager.ReplaceProductTokens( strCopyright.Replace( "Galtarix Capture", "{ProductName}" ).Replace( "KCN", "{ProductAbbreviation}N" ) ) );
			WriteLine( "" );
		}
		
        void OutputServices()
        {
            // Out buffer of capacity 1024 that the native call fills with the service's display
            // name; it is reused for the second service.
            StringBuilder sbServiceDisplayName = new StringBuilder("", 1024);
            String strService;
            String strStatus;
            Boolean bRunning;

            String strSection = m_oStrResMgr.GetString("WindowsServices");
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( strSection ) );
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( cm_strSectionSeparator ) );

            bRunning = InstUtil.IsServiceRunning("lanmanserver", sbServiceDisplayName);

            if (bRunning)
            {
                strStatus = m_oStrResMgr.GetString("Started");
            }
            else
            {
                strStatus = m_oStrResMgr.GetString("NotStarted");
            }

            // Two tabs here and one for the workstation line below, to line up the status column
            // after display names of different lengths.
            strService = sbServiceDisplayName + "\t\t" + strStatus;

            WriteLine( DorvolinResourceManager.ReplaceProductTokens( strService ) );

            bRunning = InstUtil.IsServiceRunning("lanmanworkstation", sbServiceDisplayName);

            if (bRunning)
            {
                strStatus = m_oStrResMgr.GetString("Started");
            }
            else
            {
                strStatus = m_oStrResMgr.GetString("NotStarted");
            }

            strService = sbServiceDisplayName + "\t" + strStatus;

            WriteLine( DorvolinResourceManager.ReplaceProductTokens( strService ) );
            WriteLine("");
        }

        void OutputSystemComponents()
        {
            String strComponent;

            String strSection = m_oStrResMgr.GetString("SysComponents");
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( strSection ) );
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( cm_strSectionSeparator ) );

            String version;
            // A missing key leaves the version blank, as a missing msxml.dll does below.
            using (RegistryKey registry = Registry.LocalMachine.OpenSubKey(cm_strMDACRegKey))
            {
                // GetValue returns null when the key exists but the value does not; concatenating
                // null gives an empty string, so the line then shows only the name.
                version = registry == null ? "" : (string)registry.GetValue(cm_strMDACRegValue);
            }

            strComponent = m_oStrResMgr.GetString("MDACName") + "\t\t" + version;
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( strComponent ) );

            // Looks only in the system directory; when the file is absent both the version and the
            // path print blank.
            String strXMLFileName = System.IO.Path.Combine(Environment.SystemDirectory, "msxml.dll");
            FileVersionInfo oFileVersionInfo;
            String strXMLVersion;
            try
            {
                oFileVersionInfo = FileVersionInfo.GetVersionInfo(strXMLFileName);
                strXMLVersion = oFileVersionInfo.FileVersion;
            }
            catch (FileNotFoundException)
            {
                strXMLVersion = "";
                strXMLFileName = "";
            }

            strComponent = m_oStrResMgr.GetString("XMLName") + "\t\t" + strXMLVersion
                                                             + "\t" + strXMLFileName;
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( strComponent ) );

            // Both values describe the runtime this tool is running on, not every installed
            // framework version.
            String strRuntimeDirectory
                            = System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory();
            String strFrameworkVersion
                            = System.Runtime.InteropServices.RuntimeEnvironment.GetSystemVersion();
            strComponent = m_oStrResMgr.GetString("NetRuntime") + "\t" + strFrameworkVersion
                                                                + "\t" + strRuntimeDirectory;
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( strComponent ) );

            WriteLine("");
        }

        void OutputAscentConnections()
        {
            LicClientConnection  oLicClientConnection;
            String               strException = "";

            Boolean bConnected = false;

            String strSection = DorvolinResourceManager.ReplaceProductTokens( m_oStrResMgr.GetString("AscentConnections") );
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( strSection ) );
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( cm_strSectionSeparator ) );

            // Accessing the Server Path
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( m_oStrResMgr.GetString("AccessingServerPath") ) );
            // Directory.Exists returns false rather than throwing for a null, missing or
            // unreachable path, so this check cannot abort the report.
            String strServerPath = AscentInfo.ServerPath;
            if (Directory.Exists(strServerPath))
            {
                WriteLine( DorvolinResourceManager.ReplaceProductTokens( m_oStrResMgr.GetString("CanAccessServerPath") ) );
            }
            else
            {
                WriteLine( DorvolinResourceManager.ReplaceProductTokens( m_oStrResMgr.GetString("UnableToAccessServerPath") ) );
            }

            // LicenseServer Connection
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( m_oStrResMgr.GetString("ConnectingToLicenseServer") ) );
            oLicClientConnection = new LicClientConnection();
            try
            {
                // Set before InitWithName so the connection attempt uses this retry limit.
                oLicClientConnection.MaxRetries = 20;
                oLicClientConnection.InitWithName("ACSysInfo Test");
                // Reached only if InitWithName returns without throwing; any exception leaves
                // bConnected false and keeps its message for the report.
                bConnected = true;
            }
            catch (Exception exception)
            {
                strException = exception.Message;
            }
            finally
            {
                // The connection is disposed whether or not it connected, because it is used only
                // as a reachability test.
                if (oLicClientConnection != null)
                {
                    oLicClientConnection.ClientDispose();
                }
            }

            if (bConnected)
            {
                WriteLine( DorvolinResourceManager.ReplaceProductTokens( m_oStrResMgr.GetString("ConnectedToLicServer") ) );
            }
            else
            {
                WriteLine( DorvolinResourceManager.ReplaceProductTokens( m_oStrResMgr.GetString("NotConnectedToLicServer") ) );
                WriteLine( DorvolinResourceManager.ReplaceProductTokens( m_oStrResMgr.GetString("FollowingErrorReturned") ) );
                WriteLine( DorvolinResourceManager.ReplaceProductTokens( strException ) );
            }

            WriteLine("");
        }

        void OutputNetworkAdapters()
        {
            String strSection = m_oStrResMgr.GetString("NetAdapters");
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( strSection ) );
            WriteLine( DorvolinResourceManager.ReplaceProductTokens( cm_strSectionSeparator ) );

            try
            {
                // Maps the WMI adapter Index to its padded name; later joined with the
                // configuration class, whose instances share the same Index.
                Hashtable oAdapterIndexes = new Hashtable();

                // NetworkAdapter
                ManagementClass oManClassAdapter = new ManagementClass("Win32_NetworkAdapter");
                ManagementObjectCollection oManInstAdapter = oManClassAdapter.GetInstances();
                if (oManInstAdapter != null)
                {
                    foreach (ManagementObject oManObjAdapter in oManInstAdapter)
                    {
                        String strInterfaceName = null;
                        try
                        {
                            // Reading a property the instance lacks throws ManagementException;
                            // that adapter is then left out instead of ending the section.
                            strInterfaceName = (String)oManObjAdapter["NetConnectionID"];
                        }
                        catch (ManagementException)
                        {
                            // See COCR00024510
                        }
                        if (strInterfaceName != null)
                        {
                            UInt32 uIndex = (UInt32)oManObjAdapter["Index"];
                            String strName = (String)oManObjAdapter["Name"];
                            // Pads to a fixed 45-character column: a 14-character name gets 31
                            // trailing spaces, while longer names are left as they are.
                            strName = strName.PadRight(45);
                            // Hashtable.Add throws ArgumentException on a repeated Index; that
                            // exception is not a ManagementException, so it would end the whole
                            // report in OutputACSysInfo.
                            oAdapterIndexes.Add(uIndex, strName);
                        }
                    }
                }

                // Fallback pass over the same collection, used only when the first pass kept
                // nothing; adapters with a MAC address are listed instead.
                if (oAdapterIndexes.Count == 0)
                {
                    // No adapters with a "NetConnectionID" were found (COCR00024510),
                    // so instead use a "MACAddress" element
                    if (oManInstAdapter != null)
                    {
                        foreach (ManagementObject oManObjAdapter in oManInstAdapter)
                        {
                            String strMACAddress = null;
                            try
                            {
                                strMACAddress = (String)oManObjAdapter["MACAddress"];
                            }
                            catch (ManagementException)
                            {
                                // See COCR00024510
                            }
                            if (strMACAddress != null)
                            {
                                UInt32 uIndex = (UInt32)oManObjAdapter["Index"];
                                String strName = (String)oManObjAdapter["Name"];
                                strName = strName.PadRight(45);
                                oAdapterIndexes.Add(uIndex, strName);
                            }
                        }
                    }
                }

                // NetworkAdapterConfiguration
                ManagementClass oManClassAdapterConfiguration = new ManagementClass("Win32_NetworkAdapterConfiguration");
                ManagementObjectCollection oManInstAdapterConfiguration = oManClassAdapterConfiguration.GetInstances();
                if (oManInstAdapterConfiguration != null)
                {
                    String strTCPIPName = m_oStrResMgr.GetString("TCPIPName");
                    foreach (ManagementObject oManObjAdapterConfiguration in oManInstAdapterConfiguration)
                    {
                        UInt32 uIndex = (UInt32)oManObjAdapterConfiguration["Index"];
                        // Configurations whose Index was not kept above are skipped, so only the
                        // adapters chosen earlier are printed.
                        if (oAdapterIndexes.ContainsKey(uIndex))
                        {
                            String strName = (String)oAdapterIndexes[uIndex];
                            Boolean bIPEnabled = (Boolean)oManObjAdapterConfiguration["ipEnabled"];
                            string status;
                            if (bIPEnabled)
                            {
                                status = m_oStrResMgr.GetString("Enabled");
                            }
                            else
                            {
                                status = m_oStrResMgr.GetString("Disabled");
                            }
                            // Written without ReplaceProductTokens, so adapter names and statuses
                            // appear exactly as returned.
                            WriteLine(strName + "\t" + strTCPIPName + "\t" + status);
                        }
                    }
                }
            }
            catch (ManagementException exception)
            {
                WriteLine("");
                if (m_oStrResMgr != null)
                {
                    String strException = m_oStrResMgr.GetString("NetAdaptorException");
                    WriteLine( strException );
                }
                WriteLine( DorvolinResourceManager.ReplaceProductTokens( exception.Message ) );
            }

            WriteLine("");
        }

        void OutputDataProviders()
        {
            String strSection = m_oStrResMgr.GetString("DataProviders");
            WriteLine(DorvolinResourceManager.ReplaceProductTokens(strSection));
            WriteLine(DorvolinResourceManager.ReplaceProductTokens(cm_strSectionSeparator));

            // The first argument is a resource key used for the display name, not the text
            // printed.
            OutputDataProvider("Oracle", DataProviderLoader.OracleDataProvider);

            OutputDataProvider("DB2", DataProviderLoader.Db2DataProvider);
        }

        /// <summary>
        /// A null provider means it could not be loaded and gives one "name NotLoaded" line;
        /// otherwise the assembly's full name, the runtime version it was built for and its file
        /// location are printed.
        /// </summary>
        void OutputDataProvider(string strDbmsResource, IDataProvider oDataProvider)
        {
            if (oDataProvider == null)
            {
                String strDbName = m_oStrResMgr.GetString(strDbmsResource);
                String strNotLoaded = m_oStrResMgr.GetString("NotLoaded");
                String strOutput = string.Format("{0} {1}", strDbName, strNotLoaded);
                WriteLine(strOutput);
            }
            else
            {
                Assembly oAssembly = oDataProvider.Assembly;
                WriteLine(oAssembly.FullName);
                String strDotNetVersion = m_oStrResMgr.GetString("DotNetVersion");
                String strOutput = string.Format("{0}: {1}", strDotNetVersion, oAssembly.ImageRuntimeVersion);
                WriteLine(strOutput);
                WriteLine(oAssembly.Location);
            }
            WriteLine("");
        }

        /// <summary>
        /// Every report line goes through here, so the console and the log get identical text in
        /// the same order.
        /// </summary>
        void WriteLine(String strLine)
        {
            Console.WriteLine(strLine);

            if (m_oLogStreamWriter != null)
            {
                m_oLogStreamWriter.WriteLine(strLine);
            }
        }

        /// <summary>
        /// Static and outside the instance, so it builds its own resource manager and writes to the
        /// console only; the log writer cannot be reached from here.
        /// </summary>
        private static void AppUnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            Exception oException = e.ExceptionObject as Exception;

            Console.WriteLine("");

            ResourceManager oStrResMgr = new ResourceManager(cm_strResourceName,
                                                             Assembly.GetExecutingAssembly());
            if (oStrResMgr != null)
            {
                String strException = oStrResMgr.GetString("ExceptionPrompt");
                Console.WriteLine(strException);
            }

            Console.WriteLine(oException.Message);
        }
    }
}
