// Stand-in for the commercial nsoftware.IPWorks component (see Snmpmgr.cs): the local adapters' data through
// System.Net.NetworkInformation.NetworkInterface.
using System.ComponentModel;
using System.Linq;
using System.Net.NetworkInformation;
using System.Net.Sockets;

namespace nsoftware.IPWorks
{
    /// <summary>The adapters that are up and have an IPv4 address; AdapterIndex (from 1) picks the one the Adapter* members describe.</summary>
    public class Ipinfo : Component
    {
        readonly NetworkInterface[] m_adapters = NetworkInterface.GetAllNetworkInterfaces()
            .Where(n => n.OperationalStatus == OperationalStatus.Up && n.Supports(NetworkInterfaceComponent.IPv4)
                        && n.GetIPProperties().UnicastAddresses.Any(a => a.Address.AddressFamily == AddressFamily.InterNetwork))
            .ToArray();

        public int AdapterCount => m_adapters.Length;
        public int AdapterIndex { get; set; } = 1;

        NetworkInterface Adapter => m_adapters[AdapterIndex - 1];
        UnicastIPAddressInformation IPv4 => Adapter.GetIPProperties().UnicastAddresses.First(a => a.Address.AddressFamily == AddressFamily.InterNetwork);

        /// <summary>"ETHERNET", "LOOPBACK", ... (the interface type in upper case).</summary>
        public string AdapterType => Adapter.NetworkInterfaceType.ToString().ToUpperInvariant();
        public int AdapterDeviceIndex => Adapter.GetIPProperties().GetIPv4Properties().Index;
        public string AdapterIPAddress => IPv4.Address.ToString();
        public string AdapterSubnetMask => IPv4.IPv4Mask?.ToString() ?? "";
        public string AdapterGateway => string.Join(" ", Adapter.GetIPProperties().GatewayAddresses
            .Where(g => g.Address.AddressFamily == AddressFamily.InterNetwork).Select(g => g.Address.ToString()));
        /// <summary>The MAC as 00:1A:2B:3C:4D:5E.</summary>
        public string AdapterPhysicalAddress => string.Join(":", Adapter.GetPhysicalAddress().GetAddressBytes().Select(b => b.ToString("X2")));
    }
}
