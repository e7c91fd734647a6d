// Stand-in for System.Management (WMI), which throws NotImplementedException under Mono: the
// members 009 and 015 call, over a reader of "SELECT * FROM <class> [WHERE <prop> = <value>]".
// Win32_NetworkAdapterConfiguration comes from System.Net.NetworkInformation; the two
// MSNdis_80211 classes from /proc/net/wireless (or the file WMI_NET_WIRELESS names) and the
// kernel's wireless extensions.
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace System.Management
{
    /// <summary>
    /// An unknown property gives null in this stub, unlike System.Management, where reading a
    /// property the object does not have throws a ManagementException.
    /// </summary>
    public class ManagementObject
    {
        readonly Dictionary<string, object> properties = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public object this[string name]
        {
            get { object value; properties.TryGetValue(name, out value); return value; }
            set { properties[name] = value; }
        }
        public object GetPropertyValue(string name) { return this[name]; }
    }

    public class ManagementObjectCollection : IEnumerable
    {
        readonly List<ManagementObject> objects;
        internal ManagementObjectCollection(List<ManagementObject> objects) { this.objects = objects; }
        public IEnumerator GetEnumerator() { return objects.GetEnumerator(); }
    }

    public class ManagementObjectSearcher
    {
        readonly string query;
        public ManagementObjectSearcher(string query) { this.query = query; }
        /// <summary>
        /// The scope is ignored in this stub, unlike System.Management, which runs the query in
        /// that namespace; here the class name alone picks the rows.
        /// </summary>
        public ManagementObjectSearcher(string scope, string query) { this.query = query; }

        public ManagementObjectCollection Get()
        {
            // Only "SELECT * FROM class" with at most one equality test is accepted in this stub,
            // while System.Management takes full WQL (property lists, AND, LIKE and more); any
            // other query fails with "Invalid query".
            Match m = Regex.Match(query, @"^\s*SELECT\s+\*\s+FROM\s+(\w+)(?:\s+WHERE\s+(\w+)\s*=\s*'?([^']*?)'?\s*)?$", RegexOptions.IgnoreCase);
            if (!m.Success) throw new ManagementException("Invalid query");
            List<ManagementObject> rows;
            switch (m.Groups[1].Value.ToLowerInvariant())
            {
                case "win32_networkadapterconfiguration": rows = Adapters(); break;
                case "msndis_80211_receivedsignalstrength": rows = Wireless(false); break;
                case "msndis_80211_servicesetidentifier": rows = Wireless(true); break;
                default: throw new ManagementException("Invalid class");
            }
            // Here every value, booleans included, is compared as its string form, ignoring case,
            // so "WHERE IPEnabled = TRUE" matches the value true.
            if (m.Groups[2].Success)
                rows = rows.FindAll(row => string.Equals(Convert.ToString(row[m.Groups[2].Value]), m.Groups[3].Value, StringComparison.OrdinalIgnoreCase));
            return new ManagementObjectCollection(rows);
        }

        static string[] OrNull(IEnumerable<string> values)
        {
            string[] array = values.ToArray();
            return array.Length == 0 ? null : array;
        }

        /// <summary>One row per network interface but loopback, numbered as Windows captions them.</summary>
        static List<ManagementObject> Adapters()
        {
            List<ManagementObject> rows = new List<ManagementObject>();
            foreach (NetworkInterface nic in NetworkInterface.GetAllNetworkInterfaces())
            {
                if (nic.NetworkInterfaceType == NetworkInterfaceType.Loopback) continue;
                IPInterfaceProperties ip = nic.GetIPProperties();
                UnicastIPAddressInformation[] addresses = ip.UnicastAddresses.Where(a => a.Address.AddressFamily == AddressFamily.InterNetwork).ToArray();
                // As on Windows, the IPv6 addresses follow the IPv4 ones, their subnets given as prefix lengths.
                IPAddress[] addresses6 = ip.UnicastAddresses.Where(a => a.Address.AddressFamily == AddressFamily.InterNetworkV6).Select(a => new IPAddress(a.Address.GetAddressBytes())).ToArray();
                byte[] mac = nic.GetPhysicalAddress().GetAddressBytes();
                ManagementObject row = new ManagementObject();
                row["Caption"] = string.Format("[{0:D8}] {1}", rows.Count + 1, nic.Description);
                row["Description"] = nic.Description;
                row["IPEnabled"] = nic.OperationalStatus == OperationalStatus.Up && addresses.Length > 0;
                row["IPAddress"] = OrNull(addresses.Select(a => a.Address.ToString()).Concat(addresses6.Select(a => a.ToString())));
                row["IPSubnet"] = OrNull(addresses.Select(a => a.IPv4Mask == null ? "" : a.IPv4Mask.ToString()).Concat(addresses6.Select(PrefixLength)));
                row["DefaultIPGateway"] = OrNull(ip.GatewayAddresses.Select(g => g.Address.ToString()));
                row["DNSServerSearchOrder"] = OrNull(ip.DnsAddresses.Where(a => a.AddressFamily == AddressFamily.InterNetwork).Select(a => a.ToString()));
                row["MACAddress"] = mac.Length == 0 ? null : string.Join(":", mac.Select(b => b.ToString("X2")));
                row["DNSHostName"] = Dns.GetHostName();
                row["DNSDomain"] = string.IsNullOrEmpty(ip.DnsSuffix) ? null : ip.DnsSuffix;
                rows.Add(row);
            }
            return rows;
        }

        /// <summary>The prefix length of an IPv6 address, from the kernel's list of them (Mono's PrefixLength is not implemented).</summary>
        static string PrefixLength(IPAddress address)
        {
            string hex = string.Concat(address.GetAddressBytes().Select(b => b.ToString("x2")));
            string[] fields = File.Exists("/proc/net/if_inet6") ? File.ReadAllLines("/proc/net/if_inet6").Select(l => l.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)).FirstOrDefault(f => f[0] == hex) : null;
            return fields == null ? "" : Convert.ToInt32(fields[2], 16).ToString();
        }

        /// <summary>One active row per interface that /proc/net/wireless lists: its signal level (dBm) or its SSID.</summary>
        static List<ManagementObject> Wireless(bool ssid)
        {
            List<ManagementObject> rows = new List<ManagementObject>();
            string path = Environment.GetEnvironmentVariable("WMI_NET_WIRELESS") ?? "/proc/net/wireless";
            if (!File.Exists(path)) return rows;
            foreach (string line in File.ReadAllLines(path).Skip(2))
            {
                // " wlan0: 0000   54.  -56.  -256  ..." : interface, status, link, level, noise
                string[] fields = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                if (fields.Length < 4 || !fields[0].EndsWith(":")) continue;
                string name = fields[0].TrimEnd(':');
                ManagementObject row = new ManagementObject();
                row["InstanceName"] = name;
                row["Active"] = true;
                if (ssid) row["Ndis80211SsId"] = SsId(name);
                else row["Ndis80211ReceivedSignalStrength"] = (int)double.Parse(fields[3].TrimEnd('.'), System.Globalization.CultureInfo.InvariantCulture);
                rows.Add(row);
            }
            return rows;
        }

        [DllImport("libc", SetLastError = true)]
        static extern int socket(int domain, int type, int protocol);
        [DllImport("libc", SetLastError = true)]
        static extern int ioctl(int fd, ulong request, byte[] iwreq);
        [DllImport("libc")]
        static extern int close(int fd);

        const ulong SIOCGIWESSID = 0x8B1B;

        /// <summary>NDIS_802_11_SSID: the length as a 4-byte integer, then up to 32 bytes of name; empty when the kernel reports none.</summary>
        static byte[] SsId(string interfaceName)
        {
            byte[] result = new byte[36];
            IntPtr essid = Marshal.AllocHGlobal(33);
            int fd = socket(2, 2, 0); // AF_INET, SOCK_DGRAM
            try
            {
                // struct iwreq: the interface name (16 bytes), then struct iw_point { pointer, length, flags }
                byte[] iwreq = new byte[32];
                Encoding.ASCII.GetBytes(interfaceName, 0, Math.Min(interfaceName.Length, 15), iwreq, 0);
                BitConverter.GetBytes(essid.ToInt64()).CopyTo(iwreq, 16);
                BitConverter.GetBytes((ushort)33).CopyTo(iwreq, 24);
                if (fd >= 0 && ioctl(fd, SIOCGIWESSID, iwreq) == 0)
                {
                    int length = Math.Min((int)BitConverter.ToUInt16(iwreq, 24), 32);
                    result[0] = (byte)length;
                    Marshal.Copy(essid, result, 4, length);
                }
            }
            finally
            {
                if (fd >= 0) close(fd);
                Marshal.FreeHGlobal(essid);
            }
            return result;
        }
    }

    public class ManagementException : Exception
    {
        public ManagementException(string message) : base(message) { }
    }
}
