/*
 * Installs, configures, starts and removes a Windows service whose pluggable components are listed
 * in the registry under cm_strServiceRegKey, with one subkey per product holding one service
 * subkey. ACServiceController reads each component's assembly, class, enabled flag and protocol,
 * loads and instantiates it, and wraps it in a ServiceInfoItem. ApplyChanges then changes one item
 * or all of them, uninstalls or reinstalls the service through InstallUtil, sets its logon account
 * and description through WindowsService, and writes ports and flags back. ServiceInfoItem.Update
 * stores each flag in the registry and, when asked, adds or removes this host's Service element in
 * the shared XML configuration. Win32InteropServices holds native declarations and constants, of
 * which IsSCMRunning uses the system-directory, file and window calls.
 */
using System;
using System.ServiceProcess;
using System.IO;
using System.Reflection;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Text;
using System.Resources;
using System.Threading;
using System.Windows.Forms;
using System.Collections;
using System.Runtime.Remoting;
using Galtarix.RENLETEC.Error;
using Galtarix.ACService;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Xml;
using Galtarix.ACConfiguration;
using Galtarix.ACService.Utility;

namespace Galtarix.ACService.Utility
{
   /// <summary>
   /// Holds the ports and logon account the caller edits and applies them to the service. The
   /// constructor reads the current values, so a new instance reflects the registry and the service
   /// manager as they are at that moment.
   /// </summary>
   public class ACServiceController
   {
      /// <summary>
      /// Internal so that ServiceInfoItem.Update can build each component's key path from it; every
      /// read and write goes under HKEY_LOCAL_MACHINE.
      /// </summary>
      internal const string cm_strServiceRegKey = @"Software\Galtarix Image Products\Ascent Capture Service";
      const string cm_strServiceName = "Ascent Capture Service";
      /// <summary>
      /// Upper bound, in characters, on the description UpdateSettings builds from enabled
      /// component names; a longer list is cut to this length.
      /// </summary>
      const int cm_nMaxDescriptionLength = 2057;
      /// <summary>
      /// ApplyChanges treats a password equal to this value as unchanged, and skips rewriting the
      /// logon credentials if the user name and domain are also unchanged.
      /// </summary>
      public const string cm_strDummyPassword = "***************";
      private int m_nTcpPort;
      private int m_nHttpPort;
      private string m_strUserName;
      private string m_strPassword;
      private string m_strDomain;
      /// <summary>
      /// The account in effect when this object was built or last applied. ApplyChanges compares it
      /// with UserName and Domain to detect an account change or a switch back to LocalSystem.
      /// </summary>
      private string m_strLastUserName;
      private string m_strLastDomain;
      private string m_strInstallUtil;
      private string m_strServicePath;
      /// <summary>
      /// Every service-manager operation here (find, stop, account, description, logon right) goes
      /// through this wrapper for the fixed service name.
      /// </summary>
      private WindowsService m_oService = new WindowsService( cm_strServiceName );
      /// <summary>
      /// Set by EnableService and kept for later ApplyChanges calls on the same instance; decides
      /// whether ServiceInfoItem.Update also rewrites the XML configuration.
      /// </summary>
      private bool m_bUpdateConfigFile = true;

      public ACServiceController()
      {
          RegistryKey baseKey = Registry.LocalMachine;
          // The key must already exist: OpenSubKey returns null otherwise, and the GetValue call
          // below then throws.
          using( RegistryKey serviceKey = baseKey.OpenSubKey( cm_strServiceRegKey ) )
          {
              // Missing values fall back to the defaults given here. Going through ToString
              // accepts both the string form UpdateSettings writes and a DWORD value.
              m_nTcpPort = Int32.Parse( serviceKey.GetValue( "TcpPort", 3581 ).ToString() );
              m_nHttpPort = Int32.Parse( serviceKey.GetValue( "HttpPort", 2424 ).ToString() );
          }

          string strUserName, strDomain;
          GetServiceUserAccount( out strUserName, out strDomain );
          // A user name of "LocalSystem" is stored as a null UserName and Domain, so the rest of
          // the class treats an empty account as the built-in one.
          UserName = ( strUserName == "LocalSystem" ) ? null : strUserName;
          Domain = ( strUserName == "LocalSystem" ) ? null : strDomain;
          // Snapshot used by ApplyChanges to decide whether credentials must be rewritten or the
          // service reinstalled.
          m_strLastUserName = UserName;
          m_strLastDomain = Domain;

          m_strInstallUtil = Path.Combine( System.Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), "InstallUtil.exe" );
          // ACSvc.exe is expected in the same folder as this assembly; InstallUtil comes from the
          // running framework's runtime directory, or from this folder where that has none (Mono).
          m_strServicePath = Path.Combine( Path.GetDirectoryName( Assembly.GetExecutingAssembly().Location ), "ACSvc.exe" );
          if ( !File.Exists( m_strInstallUtil ) )
              m_strInstallUtil = Path.Combine( Path.GetDirectoryName( m_strServicePath ), "InstallUtil.exe" );
      }

      /// <summary>
      /// Ports are exposed as strings. The setter parses with Int32.Parse, so non-numeric text
      /// throws FormatException and leaves the old value. A new value reaches the registry only
      /// when ApplyChanges calls UpdateSettings.
      /// </summary>
      public string TcpPort
      {
          get
          {
              return m_nTcpPort.ToString();
          }
          set
          {
              m_nTcpPort = Int32.Parse( value );
          }
      }

      public string HttpPort
      {
          get
          {
              return m_nHttpPort.ToString();
          }
          set
          {
              m_nHttpPort = Int32.Parse( value );
          }
      }

      public string UserName
      {
          get
          {
              return m_strUserName;
          }
          set
          {
              m_strUserName = value;
          }
      }

      public string Domain
      {
          get
          {
              return m_strDomain;
          }
          set
          {
              m_strDomain = value;
          }
      }

      /// <summary>
      /// Kept only in memory. ApplyChanges passes it to the service manager when the account
      /// changed or the value differs from cm_strDummyPassword.
      /// </summary>
      public void SetPassword( string strPassword )
      {
          m_strPassword = strPassword;
      }

      /// <summary>
      /// Returns an array of IAscentCaptureService interfaces and initial enabled states.
      /// </summary>
      public ServiceInfoItem[] GetServices()
      {
          ServiceInfoItem[] aoServiceInfoItem = null;

          // Each key has the form "product\service"; the result holds one item per product subkey,
          // in registry order.
          string[] astrServiceKeys = this.GetServiceKeys();
          aoServiceInfoItem = new ServiceInfoItem[astrServiceKeys.Length];
          for ( int i = 0; i < astrServiceKeys.Length; i++ )
          {
              string strAssembly, strClass, strProtocol;
              bool bEnabled;
              GetServiceComponentRegistryInfo( astrServiceKeys[i], out strAssembly, out strClass, out bEnabled, out strProtocol );

              // A component whose class is missing, or which does not implement
              // IAscentCaptureService, makes CreateServiceComponentInstance throw, so a single bad
              // component fails the whole call.
              Assembly oAssembly = Assembly.LoadFrom( Path.Combine( GetCodeBase(), strAssembly ) );
              object oServiceComponent = CreateServiceComponentInstance( oAssembly, strAssembly, strClass );

              aoServiceInfoItem[i] = new ServiceInfoItem();
              // The "as" cast leaves ServiceInfo null for an object that lacks IServiceInfo, which
              // is why later loops check ServiceInfo for null.
              aoServiceInfoItem[i].ServiceInfo = oServiceComponent as IServiceInfo;
              aoServiceInfoItem[i].Enabled = bEnabled;
              aoServiceInfoItem[i].Protocol = strProtocol;
              // Protocol is already lowercased by GetServiceComponentRegistryInfo, so "HTTP" in
              // the registry selects HttpPort; any other protocol gets TcpPort.
              aoServiceInfoItem[i].Port = ( aoServiceInfoItem[i].Protocol == "http" ) ? HttpPort : TcpPort;
          }

          return aoServiceInfoItem;
      }

      public void ReStart()
      {
          // If the service is not installed, nothing is stopped or started.
          ServiceController oServiceController = FindACService();
          if ( null != oServiceController )
          {
              StopService( oServiceController );
              oServiceController.Start();
          }
      }

      /// <summary>
      /// If oServiceInfoItem is null, no services are enabled (no components are installed).
      /// </summary>
      public void ApplyChanges( ServiceInfoItem oServiceInfoItem )
      {
          // Read before any uninstall, so the description can be restored if the service is
          // reinstalled further down.
          string strDescription = GetServiceDescription();
          // Throws ServicesMMCOpenException with a localized message before anything has been
          // changed.
          if ( IsSCMRunning() )
          {
              ResourceManager oResourceManager = new ACSvcUtlRes();
              string strError = oResourceManager.GetString( "SCMIsRunning" );
              throw new ServicesMMCOpenException( strError );
          }

          // Example: the component is disabled in the registry and the request also disables it,
          // so there is nothing to do. Disabled to enabled, or enabled to disabled, carries on.
          if ( null != oServiceInfoItem && !IsServiceComponentEnabled( oServiceInfoItem.ServiceInfo.Key ) && !oServiceInfoItem.Enabled )
          {
              // Nothing to change, return gracefully.
              return;
          }

          ServiceController oServiceController = FindACService();
          if ( null != oServiceController )
          {
              // The service is stopped before any flag changes. If it is not installed, this block
              // neither stops nor uninstalls anything.
              StopService( oServiceController );

              if( null == oServiceInfoItem || ( !String.IsNullOrEmpty( m_strLastUserName ) && String.IsNullOrEmpty( UserName ) ) )
              {
                  // If null == oServiceInfoItem, then no name fields from the activation.xml file need
                  // to be loaded at this time.

                  // If we get to here and the service account IS valid now, but it was NOT valid the last
                  // time this class object was initialized, that means that we're coming here from a
                  // switch from an account to the LocalSystem. With the switch to the password-less 
                  // LocalSystem account, we have to completely uninstall/install the service.

                  // Uninstall only (the services need to be disabled prior to the installUtil, otherwise a LocalSystem test didn't work)
                  InstallService(false);
              }
          }

          // Reloaded after the possible uninstall, so the change is applied to items freshly read
          // from the registry.
          ServiceInfoItem[] aoServiceInfoItem = GetServices();

          bool bServicesEnabled = false;
          if ( null == oServiceInfoItem )
          {
              DisableAll( aoServiceInfoItem );
          }
          else
          {
              // True when at least one component is still enabled after this change.
              bServicesEnabled = ChangeServiceComponent( aoServiceInfoItem, oServiceInfoItem.ServiceInfo.Key, oServiceInfoItem.Enabled );
          }

          if ( bServicesEnabled )
          {
              // Installs only when the service is missing, either because it never existed or
              // because it was uninstalled above; a fresh install gets the description captured at
              // the start.
              if ( null == FindACService() )
              {
                  InstallService( true );
                  SetServiceDescription( strDescription );
              }

              // Update the password on the logon under the Image Service account with the Logon As a Service right if they exist.
              GrantServiceLogonRight( UserName, Domain );

              // Both name and domain must be non-empty. With LocalSystem (both null) the logon
              // account is left as the install set it.
              if ( !String.IsNullOrEmpty( UserName ) && !String.IsNullOrEmpty( Domain ) )
              {
                  // Make sure we don't change the LSA store if we don't have to.
                  if( UserName != m_strLastUserName || Domain != m_strLastDomain || m_strPassword != cm_strDummyPassword )
                  {
                      ChangeServiceConfiguration( Domain, UserName, m_strPassword );
                  }
              }

              // Recorded before the start, so the next ApplyChanges on this instance compares
              // against what was just applied.
              m_strLastUserName = UserName;
              m_strLastDomain = Domain;

              // Writes ports, per-component flags and a description built from the enabled names;
              // that description replaces the one restored above.
              UpdateSettings( aoServiceInfoItem );

              // Looked up again because the service may have been installed just now. Start is
              // called without a null check, so this relies on InstallService having registered
              // the service.
              ServiceController oService = FindACService();
              oService.Start();
          }
          else
          {
              // With nothing enabled, the flags are still persisted before the service is
              // uninstalled.
              UpdateSettings( aoServiceInfoItem );

              if ( null != FindACService() )
              {
                  InstallService( false );
              }
          }
      }

      public void ValidateResources(out string[] strErrorMessages, out string[] strWarningMessages)
      {
          strErrorMessages   = null;
          strWarningMessages = null;

          ServiceController oServiceController = FindACService();
          if ( null != oServiceController )
          {
              // Polls at most 60 times, one second apart (about a minute), fetching the controller
              // again through FindACService on each pass. Application.DoEvents keeps the window's
              // message loop running. If the service is still not running after the wait,
              // validation goes ahead anyway.
              for ( int i = 0; oServiceController.Status != ServiceControllerStatus.Running && i < 60; oServiceController = FindACService(), i++ )
              {
                  // Give the service and its objects a chance to get activated.

                  Application.DoEvents();
                  Thread.Sleep( 1000 );
              }
          }

          string strConnectionString   = "http://localhost:" + HttpPort + "/ACService";
          IValidate oValidate          = (IValidate)RemotingServices.Connect( typeof( IValidate ), strConnectionString );

          strErrorMessages             = oValidate.ValidateErrors();
          strWarningMessages           = oValidate.ValidateWarnings();
      }

      /// <summary>
      /// Keys are compared case-insensitively. An unknown key yields false, and so does any
      /// exception, such as a component that cannot be loaded.
      /// </summary>
      public bool IsServiceComponentEnabled( string strServiceKey )
      {
          bool bEnabled = false;

          try
          {
              ServiceInfoItem[] aoServiceInfoItem = GetServices();
              foreach ( ServiceInfoItem oServiceInfoItem in aoServiceInfoItem )
              {
                  if ( oServiceInfoItem.ServiceInfo != null && oServiceInfoItem.ServiceInfo.Key.ToLower() == strServiceKey.ToLower() )
                  {
                      bEnabled = oServiceInfoItem.Enabled;
                      break;
                  }
              }
          }
          catch
          {
              bEnabled = false;
          }

          return bEnabled;
      }

      public ServiceInfoItem FindServiceComponent( string strServiceKey, bool bInitialEnabledState )
      {
          ServiceInfoItem oServiceInfoItem = null;

          // Throws InvalidServiceKeyException for an unregistered key, or
          // InvalidServiceComponentException for a component that cannot be instantiated.
          ValidateServiceComponent( strServiceKey );

          ServiceInfoItem[] aoServiceInfoItem = GetServices();
          foreach ( ServiceInfoItem oSvrInfoItem in aoServiceInfoItem )
          {
              if ( oSvrInfoItem.ServiceInfo != null && oSvrInfoItem.ServiceInfo.Key.ToLower() == strServiceKey.ToLower() )
              {
                  // Returns a new item carrying the caller's initial enabled state instead of the
                  // registry flag, and the port that matches its protocol. The method returns null
                  // when no loaded component has the key.
                  oServiceInfoItem = new ServiceInfoItem( oSvrInfoItem.ServiceInfo, 
                                                          bInitialEnabledState, 
                                                          oSvrInfoItem.Protocol, 
                                                          ( oSvrInfoItem.Protocol.ToLower() == "http" ) ? HttpPort : TcpPort );
                  break;
              }
          }

          return oServiceInfoItem;
      }

      public void EnableService( ServiceInfoItem serviceInfoItem, bool bUpdateConfigFile )
      {
          // Stays set for later ApplyChanges calls on this instance, not just this one.
          m_bUpdateConfigFile = bUpdateConfigFile;
          ApplyChanges( serviceInfoItem );
          string[] astrErrorMessages   = null;
          string[] astrWarningMessages = null;
          ValidateResources( out astrErrorMessages, out astrWarningMessages );

          // Any message at all, even only warnings, throws EnableServiceException with both
          // arrays. The changes ApplyChanges made remain in place.
          if ( 0 < astrErrorMessages.Length || 0 < astrWarningMessages.Length )
          {
              throw new EnableServiceException( astrErrorMessages, astrWarningMessages );
          }
      }

      private bool IsSCMRunning()
      {
          bool bSCMRunning = false;

          // This checks for the Services MMC opening for editing while the service is dynamically installed/configured.
          // Need to do this because the Services MMC takes a full lock on the database and more than one process can not have it opened at the same time.

          UInt32 uSize = 520;
          // 520 characters for the system directory path; GetSystemDirectory returns the length it
          // copied.
          StringBuilder strSystemPath = new StringBuilder( (int)uSize );

          uSize = Win32InteropServices.GetSystemDirectory( strSystemPath, uSize );

          string strTargetPath = Path.Combine( strSystemPath.ToString(), "mmc.exe" );
          if ( File.Exists( strTargetPath ) )
          {
              IntPtr fHandle = Win32InteropServices.CreateFile( strTargetPath,                                                                                                // Name of the file to be opened.
                                                                (uint)Win32InteropServices.GenericRights.GENERIC_READ | (uint)Win32InteropServices.GenericRights.GENERIC_WRITE,  // Access method.
                                                                0,                                                                                                            // Prevents all attempts to open this file again after opening (prevents other processes from opening the file as well).
                                                                null,                                                                                                         // Default - security attribute returns a handle that cannot be inherited to any child processes.
                                                                (uint)Win32InteropServices.FileCreationFlags.OPEN_EXISTING,                                                   // Action to take on the file (open or create).
                                                                (uint)Win32InteropServices.FileAttributes.FILE_ATTRIBUTE_NORMAL,                                              // File attributes.
                                                                IntPtr.Zero );                                                                                                // Handle For the template to the file being created.
              // A return value of INVALID_HANDLE_VALUE signals that the open or create function generated an error. We should look for other processes that have the service on edit mode
              if ( fHandle.ToInt32() == -1 )
              {
                  // Only a console whose main window has the localized "Services" title counts. A
                  // locked mmc.exe with no such window leaves the result false.
                  bSCMRunning = ( Win32InteropServices.FindWindow( "MMCMainFrame", new ACSvcUtlRes().GetString( "Services" ) ) != IntPtr.Zero );
              }

              // Close the handle if the file was opened.
              if ( fHandle.ToInt32() != -1 )
              {
                  Win32InteropServices.CloseHandle( fHandle );
              }
          }

          return bSCMRunning;
      }

      /// <summary>
      /// Builds "product\service" for each product subkey from its first child key only. Example:
      /// product "Alpha" with children "Scan" and "Index" yields just "Alpha\Scan". Each product
      /// subkey must have at least one child key.
      /// </summary>
      private string[] GetServiceKeys()
      {
          RegistryKey serviceKey = null;
          string[] astrServiceKeys = null;
          try
          {
              serviceKey = Registry.LocalMachine.OpenSubKey( cm_strServiceRegKey );
              astrServiceKeys = serviceKey.GetSubKeyNames();
              for ( int i = 0; i < astrServiceKeys.Length; i++ )
              {
                  RegistryKey productKey = serviceKey.OpenSubKey( astrServiceKeys[i] );
                  string[] astrProductKeys = productKey.GetSubKeyNames();
                  astrServiceKeys[i] = string.Format( "{0}\\{1}", astrServiceKeys[i], astrProductKeys[0] );
                  productKey.Close();
              }
          }
          finally
          {
              // Closes the base key even when reading a subkey throws.
              if ( null != serviceKey )
              {
                  serviceKey.Close();
                  serviceKey = null;
              }
          }

          return astrServiceKeys;
      }

      private string GetCodeBase()
      {
          string strCodeBase = null;
          // The folder from AscentInfo.ExePath wins; only a null value falls back to this
          // assembly's folder.
          strCodeBase = AscentInfo.ExePath;
          if (null == strCodeBase)
          {
              string strLocation = Assembly.GetExecutingAssembly().Location.ToString();
              // Cuts at the last backslash, so the folder comes back without a trailing separator,
              // which Path.Combine accepts.
              strCodeBase = strLocation.Substring(0, strLocation.LastIndexOf('\\'));
          }
          return strCodeBase;
      }

      /// <summary>
      /// Changes only the in-memory items; UpdateSettings later persists them.
      /// </summary>
      private void DisableAll( ServiceInfoItem[] aoServiceInfoItem )
      {
          foreach ( ServiceInfoItem oService in aoServiceInfoItem )
          {
              oService.Enabled = false;
          }
      }

      /// <summary>
      /// Example: items A (enabled) and B (disabled). Key "b" with true enables B and returns true.
      /// Key "a" with false returns false, since none are left enabled. Keys match
      /// case-insensitively, and every item must have a non-null ServiceInfo.
      /// </summary>
      private bool ChangeServiceComponent( ServiceInfoItem[] astrServiceKeys, string strServiceKey, bool bServiceEnabledState )
      {
          // Returns true if any components are enabled.
          bool bServicesEnabled = false;

          foreach ( ServiceInfoItem oService in astrServiceKeys )
          {
              if ( oService.ServiceInfo.Key.ToLower() == strServiceKey.ToLower() )
              {
                  oService.Enabled = bServiceEnabledState;
              }

              if ( oService.Enabled )
              {
                  bServicesEnabled = true;
              }
          }

          return bServicesEnabled;
      }

      private void ChangeServiceConfiguration( string strDomain, string strUserName, string strPassword )
      {
          // Get the localized version of the service display name.
          string strServiceName = DorvolinResourceManager.ReplaceProductTokens( new ACSvcUtlRes().GetString( "KCServiceDisplayName" ) );

          m_oService.ChangeServiceConfiguration( string.Format( "{0}\\{1}", strDomain, strUserName ), strPassword, strServiceName );
      }

      public bool GetServiceUserAccount( out string strUserName, out string strDomain )
      {
          return m_oService.GetServiceUserAccount( out strUserName, out strDomain );
      }

      private void SetServiceDescription( string strDescription )
      {
          m_oService.SetServiceDescription( strDescription );
      }

      private string GetServiceDescription()
      {
          return m_oService.GetServiceDescription();
      }

      private ServiceController FindACService()
      {
          return m_oService.FindService();
      }

      private void InstallService(bool bInstall)
      {
          string strArgs = "/LogFile=\"\" /LogToConsole=false";
          // Install arguments are /LogFile="" /LogToConsole=false "path"; uninstall prepends
          // /uninstall to them.
          if (!bInstall) // By default only uses 1 argument (the service name) for install, for the 2nd argument we need to add /uninstall to the beginning.
          {
              strArgs = string.Format("/uninstall {0}", strArgs);
          }

          Process oProcess = new Process();
          try
          {
              oProcess.StartInfo.FileName = m_strInstallUtil;
              oProcess.StartInfo.Arguments = string.Format("{0} \"{1}\"", strArgs, m_strServicePath);
              oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
              oProcess.Start();
              // Blocks until InstallUtil exits, so the service is registered or removed before the
              // caller goes on.
              oProcess.WaitForExit();
          }
          finally
          {
              oProcess.Dispose();
          }

          if( !bInstall )
          {
              // Uninstall only.

              // Wait until the service is no longer visible in the Windows Services MMC.

              for ( int i = 0; null != FindACService() && i < 50; i++ )
              {
                  Application.DoEvents();
                  Thread.Sleep( 100 );
              }
          }
      }

      private void UpdateSettings( ServiceInfoItem[] aoServiceInfoItem )
      {
          RegistryKey serviceKey = null;
          try
          {
              // Opened writable; the ports are written as strings, which the constructor parses
              // back.
              serviceKey = Registry.LocalMachine.OpenSubKey( cm_strServiceRegKey, true );
              serviceKey.SetValue( "TcpPort",  TcpPort  );
              serviceKey.SetValue( "HttpPort", HttpPort );
              serviceKey.Close();

              ArrayList oEnabledServices = new ArrayList();
              foreach ( ServiceInfoItem oServiceInfoItem in aoServiceInfoItem )
              {
                  // Items whose component lacks IServiceInfo are skipped, both for persistence and
                  // for the description.
                  if( null != oServiceInfoItem && null != oServiceInfoItem.ServiceInfo )
                  {
                      // Note the properties of the individual ServiceInfoItems beIng set.

                      oServiceInfoItem.Update( m_bUpdateConfigFile );

                      // Create a list of the enabled services.
                      if( oServiceInfoItem.Enabled )
                      {
                          oEnabledServices.Add( oServiceInfoItem.ServiceInfo.DisplayName );
                      }
                  }
              }

              // Prepare the properties of the enabled services not using too much space (2057 max) 
              // for the Services Control Manager display for our description.

              if( oEnabledServices.Count > 0 )
              {
                  StringBuilder oSB = new StringBuilder();

                  // Example: enabled names A, B, C give "A, B, C". The separator follows every
                  // name but the last.
                  for( int i = 0; i < oEnabledServices.Count - 1; i++ )
                  {
                      oSB.AppendFormat( "{0}, ", oEnabledServices[i] );
                  }

                  oSB.Append( oEnabledServices[ oEnabledServices.Count - 1 ] );

                  string strSCMListing = oSB.ToString();
                  // If no component is enabled, this block is skipped and the service keeps its
                  // current description.
                  if( strSCMListing.Length > cm_nMaxDescriptionLength )
                  {
                      strSCMListing = strSCMListing.Substring(0, cm_nMaxDescriptionLength );
                  }

                  SetServiceDescription( strSCMListing );
              }
          }
          finally
          {
              if ( null != serviceKey )
              {
                  serviceKey.Close();
                  serviceKey = null;
              }
          }
      }

      // This method is needed in order to have the Remote DetailsControl to know if it can allow
      // deletion of a Service after all changes are applied to the Service in the Remote DetailsControl.
      public int GetEnabledServiceCount( ServiceInfoItem oExcludedService )
      {
          // Example: A, B and C are enabled and B is excluded, giving 2. Passing null counts every
          // enabled component. Matching is by display name, ignoring case.
          int nEnabledServiceCount = 0;
          ServiceInfoItem[] aoServiceInfoItem = GetServices();
          if( null != aoServiceInfoItem && aoServiceInfoItem.Length > 0 )
          {
              foreach( ServiceInfoItem oSII in aoServiceInfoItem )
              {
                  if( oSII.Enabled )
                  {
                      bool bExcluded = false;
                      if( null != oExcludedService && oSII.ServiceInfo.DisplayName.ToLower() == oExcludedService.ServiceInfo.DisplayName.ToLower() )
                          bExcluded = true;

                      if( !bExcluded )
                          nEnabledServiceCount++;
                  }
              }
          }


          return nEnabledServiceCount;
      }

      /// <summary>
      /// Reads the component subkey under HKEY_LOCAL_MACHINE. Enabled must be a DWORD: 1 means
      /// enabled, and a missing value defaults to 0 (disabled). Protocol must be present, since it
      /// is lowercased right away.
      /// </summary>
      private void GetServiceComponentRegistryInfo( string strServiceKey, out string strAssembly, out string strClass, out bool bEnabled, out string strProtocol )
      {
          strAssembly = null;
          strClass = null;
          bEnabled = false;
          strProtocol = null;

          using( RegistryKey subKey = Registry.LocalMachine.OpenSubKey( Path.Combine( cm_strServiceRegKey, strServiceKey ) ) )
          {
              strAssembly = (string)subKey.GetValue( "Assembly Name" );
              strClass = (string)subKey.GetValue( "Class" );
              bEnabled = ( 1 == (int)subKey.GetValue( "Enabled", 0 ) );
              strProtocol = ( (string)subKey.GetValue( "Protocol" ) ).ToLower();
          }
      }

      private void ValidateServiceComponent( string strServiceKey )
      {
          string[] astrServiceKeys = this.GetServiceKeys();
          // When no keys are registered, or the key is null, the check is skipped and nothing is
          // thrown.
          if ( 0 == astrServiceKeys.Length || null == strServiceKey ) return;

          bool bValidServiceKey = false;
          foreach( string strKey in astrServiceKeys )
          {
              if( null != strKey && strKey.ToLower() == strServiceKey.ToLower() )
              {
                  bValidServiceKey = true;
                  break;
              }
          }

          if ( !bValidServiceKey )
          {
              string strError = String.Format( new ACSvcUtlRes().GetString( "InvalidServicekey" ), strServiceKey );
              throw new InvalidServiceKeyException( strError );
          }

          string strAssembly;
          string strClass;
          bool bEnabled;
          string strProtocol;
          GetServiceComponentRegistryInfo( strServiceKey, out strAssembly, out strClass, out bEnabled, out strProtocol );

          Assembly oAssembly = Assembly.LoadFrom( Path.Combine( GetCodeBase(), strAssembly ) );
          // The instance is created only to prove the class exists and implements the interface;
          // it is then discarded.
          CreateServiceComponentInstance( oAssembly, strAssembly, strClass );
      }

      private void StopService( ServiceController oServiceController )
      {
          m_oService.StopService( oServiceController );
      }

      private void GrantServiceLogonRight( string strUsername, string strDomain )
      {
          if ( !String.IsNullOrEmpty( strUsername ) && !String.IsNullOrEmpty( strDomain ) )
          {
              // Uses the Domain and UserName properties, which are the values ApplyChanges passes
              // in as the arguments.
              string strAccountName = string.Format( "{0}\\{1}", Domain, UserName );
              m_oService.GrantServiceLogonRight( strAccountName );
          }
      }

      private object CreateServiceComponentInstance( Assembly oAssembly, string strAssemblyName, string strClass )
      {
          // CreateInstance returns null when no type with that full name exists in the assembly,
          // which triggers the first exception.
          object oServiceComponent = oAssembly.CreateInstance( strClass );
          IAscentCaptureService oAscentCaptureService = null;
          if ( null == oServiceComponent )
          {
              string strError = string.Format( new ACSvcUtlRes().GetString( "CannotFindClass" ), strClass, strAssemblyName );
              throw new InvalidServiceComponentException( strError );
          }

          oAscentCaptureService = oServiceComponent as IAscentCaptureService;
          if ( null == oAscentCaptureService )
          {
              string strError = string.Format( new ACSvcUtlRes().GetString( "InterfaceNotImplemented" ), strClass, strAssemblyName );
              throw new InvalidServiceComponentException( strError );
          }

          return oServiceComponent;
      }
   }

   /// <summary>
   /// Native declarations and constants. The advapi32 imports set SetLastError, so
   /// Marshal.GetLastWin32Error can report why a call failed.
   /// </summary>
   public class Win32InteropServices
   {
      public Win32InteropServices() { }

      #region Constants

      public const int E_ACCESS_DENIED = 5;

      #endregion

      #region Enumerations

      public enum FileAttributes : uint
      {
          FILE_ATTRIBUTE_READONLY              = 0x00000001,
          FILE_ATTRIBUTE_HIDDEN                = 0x00000002,
          FILE_ATTRIBUTE_SYSTEM                = 0x00000004,
          FILE_ATTRIBUTE_DIRECTORY             = 0x00000010,
          FILE_ATTRIBUTE_ARCHIVE               = 0x00000020,
          FILE_ATTRIBUTE_DEVICE                = 0x00000040,
          FILE_ATTRIBUTE_NORMAL                = 0x00000080,
          FILE_ATTRIBUTE_TEMPORARY             = 0x00000100,
          FILE_ATTRIBUTE_SPARSE_FILE           = 0x00000200,
          FILE_ATTRIBUTE_REPARSE_POINT         = 0x00000400,
          FILE_ATTRIBUTE_COMPRESSED            = 0x00000800,
          FILE_ATTRIBUTE_OFFLINE               = 0x00001000,
          FILE_ATTRIBUTE_NOT_CONTENT_INDEXED   = 0x00002000,
          FILE_ATTRIBUTE_ENCRYPTED             = 0x00004000
      }

      /// <summary>
      /// Mixes FILE_FLAG_* bits with the creation dispositions 1 to 5. Dispositions go in
      /// dwCreationDisposition and flags in dwFlagsAndAttributes, so the two kinds are never OR-ed
      /// together.
      /// </summary>
      public enum FileCreationFlags : uint
      {
          FILE_FLAG_WRITE_THROUGH              = 0x80000000,
          FILE_FLAG_OVERLAPPED                 = 0x40000000,
          FILE_FLAG_NO_BUFFERING               = 0x20000000,
          FILE_FLAG_RANDOM_ACCESS              = 0x10000000,
          FILE_FLAG_SEQUENTIAL_SCAN            = 0x08000000,
          FILE_FLAG_DELETE_ON_CLOSE            = 0x04000000,
          FILE_FLAG_BACKUP_SEMANTICS           = 0x02000000,
          FILE_FLAG_POSIX_SEMANTICS            = 0x01000000,
          FILE_FLAG_OPEN_REPARSE_POINT         = 0x00200000,
          FILE_FLAG_OPEN_NO_RECALL             = 0x00100000,
          FILE_FLAG_FIRST_PIPE_INSTANCE        = 0x00080000,

          CREATE_NEW                           = 1,
          CREATE_ALWAYS                        = 2,
          OPEN_EXISTING                        = 3,
          OPEN_ALWAYS                          = 4,
          TRUNCATE_EXISTING                    = 5
      }

      public enum FormatMessageEnum : int
      {
          FORMAT_MESSAGE_ALLOCATE_BUFFER       = 0x00000100,
          FORMAT_MESSAGE_IGNORE_INSERTS        = 0x00000200,
          FORMAT_MESSAGE_FROM_STRING           = 0x00000400,
          FORMAT_MESSAGE_FROM_HMODULE          = 0x00000800,
          FORMAT_MESSAGE_FROM_SYSTEM           = 0x00001000,
          FORMAT_MESSAGE_ARGUMENT_ARRAY        = 0x00002000,
          FORMAT_MESSAGE_MAX_WIDTH_MASK        = 0x000000FF
      }

      /// <summary>
      /// Combined with | for dwDesiredAccess, as IsSCMRunning does for read plus write.
      /// </summary>
      public enum GenericRights : uint
      {
          GENERIC_READ                         = 0x80000000,
          GENERIC_WRITE                        = 0x40000000,
          GENERIC_EXECUTE                      = 0x20000000,
          GENERIC_ALL                          = 0x10000000
      }

      public enum ServiceEnum : int
      {
          SERVICE_QUERY_CONFIG                 = 0x00000001,
          SERVICE_CHANGE_CONFIG                = 0x00000002,
          SERVICE_QUERY_STATUS                 = 0x00000004,
          SERVICE_ENUMERATE_DEPENDENTS         = 0x00000008,
          SERVICE_START                        = 0x00000010,
          SERVICE_STOP                         = 0x00000020,
          SERVICE_PAUSE_CONTINUE               = 0x00000040,
          SERVICE_INTERROGATE                  = 0x00000080,
          SERVICE_USER_DEFINED_CONTROL         = 0x00000100,
          /// <summary>
          /// Equals STANDARD_RIGHTS_REQUIRED (0x000F0000) OR-ed with the nine bits above (0x1FF).
          /// </summary>
          SERVICE_ALL_ACCESS                   = 0x000F01FF,

          STANDARD_RIGHTS_REQUIRED             = 0x000F0000
      }

      public enum ServiceErrorControl : int
      {
          SERVICE_ERROR_IGNORE                 = 0x00000000,
          SERVICE_ERROR_NORMAL                 = 0x00000001,
          SERVICE_ERROR_SEVERE                 = 0x00000002,
          SERVICE_ERROR_CRITICAL               = 0x00000003
      }

      public enum ServiceInfoLevel : int
      {
          SERVICE_CONFIG_DESCRIPTION           = 0x00000001,
          SERVICE_CONFIG_FAILURE_ACTIONS       = 0x00000002
      }

      public enum ServiceProcessType : int
      {
          SERVICE_WIN32_OWN_PROCESS            = 0x00000010,
          SERVICE_WIN32_SHARE_PROCESS          = 0x00000020,
          /// <summary>
          /// Evaluates to 0x30, both process kinds together.
          /// </summary>
          SERVICE_WIN32                        = SERVICE_WIN32_OWN_PROCESS | SERVICE_WIN32_SHARE_PROCESS
      }

      // The names that WindowsService.cs uses for the same values.
      public enum SCManagerAccess : int { SC_MANAGER_CONNECT = 0x00000001, SC_MANAGER_CREATE_SERVICE = 0x00000002 }
      public enum ServiceAccess : int { SERVICE_QUERY_CONFIG = ServiceEnum.SERVICE_QUERY_CONFIG, SERVICE_CHANGE_CONFIG = ServiceEnum.SERVICE_CHANGE_CONFIG }
      public enum ServiceType : int { SERVICE_WIN32_OWN_PROCESS = ServiceProcessType.SERVICE_WIN32_OWN_PROCESS }
      public enum ServiceSeverity : int { SERVICE_ERROR_NORMAL = ServiceErrorControl.SERVICE_ERROR_NORMAL }
      public enum InfoLevel : int { SERVICE_CONFIG_DESCRIPTION = ServiceInfoLevel.SERVICE_CONFIG_DESCRIPTION }

      public enum ServiceStartType : int
      {
          SERVICE_BOOT_START                   = 0x00000000,
          SERVICE_SYSTEM_START                 = 0x00000001,
          SERVICE_AUTO_START                   = 0x00000002,
          SERVICE_DEMAND_START                 = 0x00000003,
          SERVICE_DISABLED                     = 0x00000004
      }

      #endregion

      #region Types

      /// <summary>
      /// Size pads the marshaled struct to 4096 bytes, whatever its fields need.
      /// </summary>
      [StructLayout( LayoutKind.Sequential, Size = 4 * 1024 )]
      public struct QUERY_SERVICE_CONFIG
      {
          public int    dwServiceType;
          public int    dwStartType;
          public int    dwErrorControl;
          public IntPtr lpBinaryPathName;
          public IntPtr lpLoadOrderGroup;
          public int    dwTagId;
          public IntPtr lpDependencies;
          public IntPtr lpServiceStartName;
          public IntPtr lpDisplayName;
      }

      [StructLayout( LayoutKind.Sequential, Size = 4 * 1024 )]
      public struct SERVICE_DESCRIPTION
      {
          public IntPtr lpDescription;
      }

      /// <summary>
      /// Declared as a class, so passing null marshals a null pointer, as IsSCMRunning does.
      /// </summary>
      [StructLayout( LayoutKind.Sequential )]
      public class SECURITY_ATTRIBUTES
      {
          public int dwLength;
          public IntPtr lpSecurityDescriptor;
          public bool bInheritHandle;
      }

      #endregion

      #region Methods

      [DllImport( "advapi32.dll", SetLastError = true )]
      public static extern bool LogonUser( string lpszUsername, string lpszDomain, string lpszPassword, int dwLogonType, int dwLogonProvider, out int phToken );

      [DllImport( "kernel32.dll", SetLastError = true )]
      public static extern int FormatMessage( int dwFlags, IntPtr lpSource, int dwMessageId, int dwLanguageId, StringBuilder lpBuffer, int dwSize, IntPtr lpArguments );

      [DllImport( "advapi32.dll", SetLastError = true )]
      public static extern IntPtr OpenSCManager( string lpszMachineName, string lpszDatabaseName, int dwDesiredAccess );

      [DllImport( "advapi32.dll", SetLastError = true )]
      public static extern IntPtr OpenService( IntPtr hSCManager, string lpszServiceName, int dwDesiredAccess );

      [DllImport( "advapi32.dll", SetLastError = true )]
      public static extern bool ChangeServiceConfig( IntPtr hService, int dwServiceType, int dwStartType, int dwErrorControl, string lpBinaryPathName, string lpLoadOrderGroup, IntPtr lpdwTagId, string[] lpDependencies, string lpServiceStartName, string lpPassword, string lpDisplayName );

      /// <summary>
      /// The explicit W entry points select the Unicode forms; imports without a CharSet use the
      /// default ANSI string marshalling.
      /// </summary>
      [DllImport( "advapi32.dll", EntryPoint = "ChangeServiceConfig2W", SetLastError = true )]
      public static extern bool ChangeServiceConfig2( IntPtr hService, int dwInfoLevel, [MarshalAs( UnmanagedType.Struct )]ref SERVICE_DESCRIPTION lpInfo );

      [DllImport( "advapi32.dll", EntryPoint = "QueryServiceConfigW", SetLastError = true )]
      public static extern bool QueryServiceConfig( IntPtr hService, IntPtr lpServiceConfig, int cbBufSize, out int pcbBytesNeeded );

      [DllImport( "advapi32.dll", EntryPoint = "QueryServiceConfig2W", SetLastError = true )]
      public static extern bool QueryServiceConfig2( IntPtr hService, int dwInfoLevel, [MarshalAs( UnmanagedType.Struct )]out SERVICE_DESCRIPTION lpInfo, int cbBufSize, out int pcbBytesNeeded );

      [DllImport( "advapi32.dll", SetLastError = true )]
      public static extern bool CloseServiceHandle( IntPtr hSCObject );

      [DllImport( "advapi32.dll", SetLastError = true )]
      public static extern IntPtr LockServiceDatabase( IntPtr hSCManager );

      [DllImport( "advapi32.dll" )]
      public static extern bool UnlockServiceDatabase( IntPtr hSCLock );

      [DllImport( "user32.dll" )]
      public static extern IntPtr FindWindow( string lpClassName, string lpWindowName );

      [DllImport( "kernel32.dll" )]
      public static extern uint GetSystemDirectory( StringBuilder lpBuffer, uint uSize );

      [DllImport( "kernel32.dll" )]
      public static extern IntPtr CreateFile(string lpszFileName,
                                              uint dwDesiredAccess,
                                              uint dwShareMode,
                                              SECURITY_ATTRIBUTES oSecurityAttributes,
                                              uint dwCreationDisposition,
                                              uint dwFlagsAndAttributes,
                                              IntPtr hTemplateFile);

      [DllImport("kernel32.dll")]
      public static extern bool CloseHandle(IntPtr hObject);

      #endregion
   }
   public class ServiceInfoItem
   {
      private IServiceInfo m_oServiceInfo;
      private bool m_bEnabled;
      private string m_strProtocol;
      private string m_strPort;
      private ACConfig m_oACConfig;

      public ServiceInfoItem()
      {
         // Every instance builds its own ACConfig from AscentInfo's server and local paths,
         // including the items GetServices creates.
         m_oACConfig = new ACConfig();
         m_oACConfig.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath);
      }

      /// <summary>
      /// Chains to this() so the configuration object exists before the fields are set.
      /// </summary>
      public ServiceInfoItem(IServiceInfo oServiceInfo, bool bEnabled, string strProtocol, string strPort) : this()
      {
         m_oServiceInfo = oServiceInfo;
         m_bEnabled = bEnabled;
         m_strProtocol = strProtocol;
         m_strPort = strPort;
      }

      public IServiceInfo ServiceInfo
      {
         get
         {
            return m_oServiceInfo;
         }
         set
         {
            m_oServiceInfo = value;
         }
      }

      public bool Enabled
      {
         get
         {
            return m_bEnabled;
         }
         set
         {
            m_bEnabled = value;
         }
      }

      public string Protocol
      {
         get
         {
            return m_strProtocol;
         }
         set
         {
            m_strProtocol = value;
         }
      }

      public string Port
      {
         get
         {
            return m_strPort;
         }
         set
         {
            m_strPort = value;
         }
      }

      public void Update(bool bUpdateConfigFile)
      {
         // Items without ServiceInfo write nothing.
         if (null == ServiceInfo) return;

         // Example: key "Prod\Svc" opens the component subkey "Prod\Svc" under
         // cm_strServiceRegKey, writable. That subkey must already exist.
         RegistryKey serviceKey = Registry.LocalMachine.OpenSubKey(System.IO.Path.Combine( ACServiceController.cm_strServiceRegKey, ServiceInfo.Key ), true);
         // Stored as DWORD 1 or 0, the form GetServiceComponentRegistryInfo reads back.
         serviceKey.SetValue("Enabled", (Enabled ? 1 : 0));
         serviceKey.Close();

         if(bUpdateConfigFile)
            UpdateConfigurationFile();
      }

      private void UpdateConfigurationFile()
      {
         // Convert the string config to a dataelement config
         DataElement oConfig = new DataElement();
         // Parses the current configuration text into a DataElement tree so the Services section
         // can be edited.
         oConfig.SetXmlString(this.m_oACConfig.PreWrite());

         DataElement oServices = FindServicesElement(oConfig);
         if ( oServices == null )
         {
            // When disabling, a missing element means there is nothing to remove, so the method
            // returns without writing the file.
            if (!Enabled) return;
            oServices = oConfig.CreateChildElement("Services");
         }

         DataElement oProduct = FindServiceProductElement(oServices, ServiceInfo);
         if ( oProduct == null )
         {
            if (!Enabled) return;
            // Example: key "Prod\Svc" gives product element "Prod", the part before the last
            // backslash.
            string strProductName = ServiceInfo.Key.Substring(0, ServiceInfo.Key.LastIndexOf('\\'));
            oProduct = oServices.CreateChildElement(strProductName);
         }

         // Searched under the Services element, not the product element, by Key attribute and this
         // computer's host name.
         DataElement oService = FindServiceElement(oServices, ServiceInfo);
         if ( oService == null )
         {
            if (!Enabled) return;
            // A new Service element is created under the product element.
            oService = oProduct.CreateChildElement("Service");
         }

         if ( oService != null )
         {
            if (Enabled)
            {
               oService.SetStringAttribute("Key", ServiceInfo.Key);
               oService.SetStringAttribute("Host", SystemInformation.ComputerName);
               oService.SetStringAttribute("Protocol", Protocol.ToLower());
               oService.SetStringAttribute("Port", Port);
            }
            else
            {
               // Removes only this host's entry; entries for other hosts with the same key stay.
               oService.Delete();
            }
         }

         // This will convert the dataelement config back to a string
         m_oACConfig.Write(oConfig.GetXmlString(true));
      }


      private DataElement FindServicesElement( DataElement oRootElement )
      {
         if ( null != oRootElement )
         {
            return oRootElement.FindChildElementByName( "Services" );
         }

         return null;
      }



      private DataElement FindServiceProductElement( DataElement oServicesElement, IServiceInfo oServiceInfo )
      {

         if ( oServicesElement == null || oServiceInfo == null )
         {
            return null;
         }

         // Same product name rule as above; a key without a backslash has no product part to take.
         string strProductName = oServiceInfo.Key.Substring(0, oServiceInfo.Key.LastIndexOf('\\'));
         return oServicesElement.FindChildElementByName(strProductName);

      }

      private DataElement FindServiceElement(DataElement oServicesElement, IServiceInfo oServiceInfo)
      {
         if ( oServicesElement == null || oServiceInfo == null )
         {
            return null;
         }

         IEnumerator oEnumServiceElement = oServicesElement.FindChildElementsByAttribute("Service", "Key", oServiceInfo.Key);
         while(oEnumServiceElement.MoveNext())
         {
            // Host names are compared case-insensitively, and only the first matching entry is
            // returned.
            if(((DataElement)oEnumServiceElement.Current).GetStringAttribute("Host").ToLower() == SystemInformation.ComputerName.ToLower())
               return((DataElement)oEnumServiceElement.Current);
         }

         return null;
      }
   }
}
