// Stands in for WMI (System.Management), which Mono does not implement: the classes that a job
// reads, answered from this machine. Win32_NetworkAdapter and Win32_NetworkAdapterConfiguration
// (008's support report) list the network interfaces; Index is the interface's place in the list.
using System.Collections;
using System.Collections.Generic;
using System.Net.NetworkInformation;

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

        internal ManagementObject(params object[] aoNamesAndValues)
        {
            for (int i = 0; i < aoNamesAndValues.Length; i += 2)
                m_oProperties[(string)aoNamesAndValues[i]] = aoNamesAndValues[i + 1];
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
