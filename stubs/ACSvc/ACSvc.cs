// Stand-in for ACSvc.exe, the capture service ("Ascent Capture Service") that hosts the service
// components registered under HKLM\Software\Galtarix Image Products\Ascent Capture Service
// \<Product>\<Component>. Its part here: it runs as a service (under mono-service), answers the
// service utilities' (006) validation at http://localhost:<HttpPort>/ACService with the errors and
// warnings of the enabled components, and starts those that are services (IService), with its log
// for them (ServiceUtil), on its HTTP channel. Its installer (run by InstallUtil) enters the service
// in the service control manager through a ServiceInstaller, as on Windows.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration.Install;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.ServiceProcess;
using Galtarix.RENLETEC.Log;
using Microsoft.Win32;

namespace Galtarix.ACService.Host
{
    static class Program
    {
        static void Main()
        {
            ServiceBase.Run(new CaptureService());
        }
    }

    public class CaptureService : ServiceBase
    {
        public const string Name = "Ascent Capture Service";
        private const string cm_strRegKey = @"Software\Galtarix Image Products\Ascent Capture Service";
        private HttpChannel m_oChannel;
        private List<IService> m_oServices;

        public CaptureService()
        {
            ServiceName = Name;
        }

        protected override void OnStart(string[] args)
        {
            string strFolder = Path.GetDirectoryName(typeof(CaptureService).Assembly.Location);
            List<IServiceInfo> oComponents = new List<IServiceInfo>();
            int nHttpPort;
            using (RegistryKey oRoot = Registry.LocalMachine.OpenSubKey(cm_strRegKey))
            {
                nHttpPort = Convert.ToInt32(oRoot.GetValue("HttpPort", 2424));
                foreach (string strProduct in oRoot.GetSubKeyNames())
                    using (RegistryKey oProduct = oRoot.OpenSubKey(strProduct))
                        foreach (string strComponent in oProduct.GetSubKeyNames())
                            using (RegistryKey oComponent = oProduct.OpenSubKey(strComponent))
                                if (Convert.ToInt32(oComponent.GetValue("Enabled", 0)) == 1)
                                    oComponents.Add((IServiceInfo)Assembly.LoadFrom(Path.Combine(strFolder, (string)oComponent.GetValue("Assembly Name")))
                                        .CreateInstance((string)oComponent.GetValue("Class")));
            }
            m_oChannel = new HttpChannel(nHttpPort);
            ChannelServices.RegisterChannel(m_oChannel, false);
            RemotingServices.Marshal(new Validation(oComponents), "ACService");
            m_oServices = oComponents.OfType<IService>().ToList();
            foreach (IService oService in m_oServices)
            {
                oService.Init(new ServiceUtil());
                oService.Start();
            }
        }

        protected override void OnStop()
        {
            foreach (IService oService in m_oServices)
                oService.Stop();
            ChannelServices.UnregisterChannel(m_oChannel);
        }
    }

    /// <summary>The validation of the enabled components' resources.</summary>
    public class Validation : MarshalByRefObject, IValidate
    {
        private readonly List<IServiceInfo> m_oComponents;

        public Validation(List<IServiceInfo> oComponents)
        {
            m_oComponents = oComponents;
        }

        public string[] ValidateErrors()
        {
            return m_oComponents.SelectMany(c => c.ValidateErrorResources()).ToArray();
        }

        public string[] ValidateWarnings()
        {
            return m_oComponents.SelectMany(c => c.ValidateWarningResources()).ToArray();
        }

        public override object InitializeLifetimeService()
        {
            return null; // as long as the service runs
        }
    }

    /// <summary>The host's log for its components: the service's event log, and the product's error log.</summary>
    public class ServiceUtil : IServiceUtil
    {
        public void WriteEventLogEntryWarning(string strMessage)
        {
            EventLog.WriteEntry(CaptureService.Name, strMessage, EventLogEntryType.Warning);
        }

        public void WriteEventLogEntryError(string strMessage)
        {
            EventLog.WriteEntry(CaptureService.Name, strMessage, EventLogEntryType.Error);
        }

        public void WriteEventLogEntryInfo(string strMessage)
        {
            EventLog.WriteEntry(CaptureService.Name, strMessage, EventLogEntryType.Information);
        }

        public void WriteCaptureLogEntry(string strSource, int nLine, int nPkg, int nErr1, int nErr2, int nErr3, string strMsg1, string strMsg2, string strMsg3)
        {
            new CaptureLog().LogError(strSource, nLine, nPkg, nErr1, nErr2, nErr3, strMsg1, strMsg2, strMsg3);
        }
    }

    [RunInstaller(true)]
    public class CaptureServiceInstaller : Installer
    {
        public CaptureServiceInstaller()
        {
            // The service runs as LocalSystem until the service utilities set an account.
            Installers.Add(new ServiceProcessInstaller { Account = ServiceAccount.LocalSystem });
            Installers.Add(new ServiceInstaller { ServiceName = CaptureService.Name, DisplayName = CaptureService.Name, StartType = ServiceStartMode.Automatic });
        }
    }
}
