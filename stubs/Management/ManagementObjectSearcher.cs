// Stand-in for WMI (System.Management), which Mono does not implement. Only the query the project makes,
// "SELECT * FROM Win32_NetworkAdapterConfiguration ...", is answered: one object per network adapter
// with a MAC address, built from System.Net.NetworkInformation, with the properties Index,
// MacAddress ("00:1A:2B:3C:4D:5E", as WMI writes it) and IPEnabled.
using System.Collections;
using System.Collections.Generic;
using System.Net.NetworkInformation;
using System.Net.Sockets;

namespace System.Management
{
    /// <summary>
    /// Only the class name is checked: unlike WMI, any WHERE clause is ignored, and adapters
    /// without a six-byte MAC, which WMI also lists, are skipped.
    /// </summary>
    public class ManagementObjectSearcher
    {
        private readonly string m_Query;

        public ManagementObjectSearcher(string queryString)
        {
            m_Query = queryString;
        }

        public ManagementObjectCollection Get()
        {
            var list = new List<ManagementObject>();
            if (m_Query.IndexOf("Win32_NetworkAdapterConfiguration", StringComparison.OrdinalIgnoreCase) < 0)
                throw new ManagementException("Not supported by the stand-in: " + m_Query);
            NetworkInterface[] nics = NetworkInterface.GetAllNetworkInterfaces();
            for (int i = 0; i < nics.Length; i++)
            {
                byte[] mac = nics[i].GetPhysicalAddress().GetAddressBytes();
                if (mac.Length != 6) continue;
                bool ipEnabled = false;
                foreach (UnicastIPAddressInformation ip in nics[i].GetIPProperties().UnicastAddresses)
                    if (ip.Address.AddressFamily == AddressFamily.InterNetwork) ipEnabled = true;
                var props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                props["Index"] = i;
                props["MacAddress"] = BitConverter.ToString(mac).Replace('-', ':');
                // Unlike WMI, which reports whether TCP/IP is bound, this needs an IPv4 address
                // and a link that is up.
                props["IPEnabled"] = ipEnabled && nics[i].OperationalStatus == OperationalStatus.Up;
                list.Add(new ManagementObject(props));
            }
            return new ManagementObjectCollection(list);
        }
    }

    public class ManagementObjectCollection : IEnumerable
    {
        private readonly List<ManagementObject> m_Items;

        internal ManagementObjectCollection(List<ManagementObject> items)
        {
            m_Items = items;
        }

        public IEnumerator GetEnumerator()
        {
            return m_Items.GetEnumerator();
        }
    }

    public class ManagementObject
    {
        private readonly Dictionary<string, object> m_Properties;

        internal ManagementObject(Dictionary<string, object> properties)
        {
            m_Properties = properties;
        }

        public object GetPropertyValue(string propertyName)
        {
            object value;
            if (!m_Properties.TryGetValue(propertyName, out value))
                throw new ManagementException("Not found: " + propertyName);
            return value;
        }
    }

    public class ManagementException : Exception
    {
        public ManagementException(string message) : base(message)
        {
        }
    }
}
