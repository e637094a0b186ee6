// Stands in for WMI (System.Management), which Mono does not implement: the classes that a job
// reads, answered from this machine. Win32_NetworkAdapter and Win32_NetworkAdapterConfiguration
// (008's support report) list the network interfaces; Index is the interface's place in the list.
// Win32_Service by Name (060) gives the ProcessID of a service of the service control manager's
// stand-in (stubs/native): the id in its mono-service's lock file while that process runs, else 0.
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net.NetworkInformation;
using System.Text.RegularExpressions;

namespace System.Management
{
    public class ManagementException : SystemException
    {
        public ManagementException(string strMessage) : base(strMessage) { }
    }

    /// <summary>An instance of a WMI class: its properties by name, in any case.</summary>
    public class ManagementObject
    {
        private readonly Dictionary<string, object> m_oProperties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private readonly string m_strPath;

        internal ManagementObject(params object[] aoNamesAndValues)
        {
            for (int i = 0; i < aoNamesAndValues.Length; i += 2)
                m_oProperties[(string)aoNamesAndValues[i]] = aoNamesAndValues[i + 1];
        }

        /// <summary>The instance at an object path, read by Get: only Win32_Service.Name='...'.</summary>
        public ManagementObject(string strPath)
        {
            m_strPath = strPath;
        }

        public void Get()
        {
            Match oPath = Regex.Match(m_strPath, @"^Win32_Service\.Name='((?:[^'\\]|\\.)*)'$", RegexOptions.IgnoreCase);
            if (!oPath.Success)
                throw new ManagementException("Invalid object path");
            string strService = Path.Combine(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") ?? "/usr/share/.mono/registry",
                "..", "services", Regex.Replace(oPath.Groups[1].Value, @"\\(.)", "$1"));
            if (!Directory.Exists(strService))
                throw new ManagementException("Not found");
            string strLock = Path.Combine(strService, "lock");
            uint nProcessId;
            if (!File.Exists(strLock) || !uint.TryParse(File.ReadAllText(strLock).Trim(), out nProcessId) || !Directory.Exists("/proc/" + nProcessId))
                nProcessId = 0;
            m_oProperties["ProcessID"] = nProcessId;
        }

        public object this[string strPropertyName]
        {
            get
            {
                object oValue;
                if (!m_oProperties.TryGetValue(strPropertyName, out oValue))
                    throw new ManagementException("Not found");
                return oValue;
            }
        }
    }

    public class ManagementObjectCollection : IEnumerable
    {
        private readonly List<ManagementObject> m_oObjects;

        internal ManagementObjectCollection(List<ManagementObject> oObjects)
        {
            m_oObjects = oObjects;
        }

        public IEnumerator GetEnumerator()
        {
            return m_oObjects.GetEnumerator();
        }
    }

    public class ManagementClass
    {
        private readonly string m_strPath;

        public ManagementClass(string strPath)
        {
            m_strPath = strPath;
        }

        public ManagementObjectCollection GetInstances()
        {
            List<ManagementObject> oObjects = new List<ManagementObject>();
            NetworkInterface[] aoInterfaces = NetworkInterface.GetAllNetworkInterfaces();
            for (int i = 0; i < aoInterfaces.Length; i++)
            {
                NetworkInterface oInterface = aoInterfaces[i];
                if (string.Equals(m_strPath, "Win32_NetworkAdapter", StringComparison.OrdinalIgnoreCase))
                {
                    string strMac = oInterface.GetPhysicalAddress().ToString();
                    oObjects.Add(new ManagementObject("Index", (uint)i, "Name", oInterface.Description,
                        "NetConnectionID", oInterface.Name, "MACAddress", strMac.Length == 0 ? null : strMac));
                }
                else if (string.Equals(m_strPath, "Win32_NetworkAdapterConfiguration", StringComparison.OrdinalIgnoreCase))
                {
                    oObjects.Add(new ManagementObject("Index", (uint)i, "IPEnabled", oInterface.GetIPProperties().UnicastAddresses.Count > 0));
                }
                else
                {
                    throw new ManagementException("Invalid class");
                }
            }
            return new ManagementObjectCollection(oObjects);
        }
    }
}
