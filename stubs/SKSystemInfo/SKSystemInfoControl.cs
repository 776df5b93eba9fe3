// Stand-in for the SKSystemInfo ActiveX control, which runs only under Windows COM. It reads this
// machine's own tables through System.Net.NetworkInformation and /proc/net, so that AxSKSystemInfo
// has a control to pass its calls to where no ActiveX control can be made.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Windows.Forms;

namespace SKSystemInfo {
    public class SKSystemInfoControl : SKSYSTEMINFOLib._DSKSystemInfo {
        /// <summary>
        /// E_FAIL, the HRESULT returned where a call finds nothing to act on.
        /// </summary>
        private const int E_FAIL = unchecked((int)0x80004005);

        /// <summary>
        /// The blacklist's entries, each the five values given to TcpConnectionBlackListAdd.
        /// </summary>
        private readonly List<object[]> blackList = new List<object[]>();

        private static IPGlobalProperties Global {
            get { return IPGlobalProperties.GetIPGlobalProperties(); }
        }

        /// <summary>
        /// Sets the VARIANT to a two-dimensional array, rows in dimension 1 and a row's fields in
        /// dimension 2, and returns S_OK.
        /// </summary>
        private static int Fill(ref object table, IEnumerable<object[]> rows) {
            List<object[]> list = rows.ToList();
            object[,] array = new object[list.Count, list.Count == 0 ? 0 : list[0].Length];
            for (int i = 0; i < array.GetLength(0); i++) {
                for (int j = 0; j < array.GetLength(1); j++) {
                    array[i, j] = list[i][j];
                }
            }
            table = array;
            return 0;
        }

        /// <summary>
        /// A row per counter of a statistics object: its name and its value, a flag as text.
        /// </summary>
        private static IEnumerable<object[]> Counters(object statistics) {
            return statistics.GetType().GetProperties().Select(property => {
                object value = property.GetValue(statistics, null);
                return new object[] { property.Name, value is bool ? value.ToString() : value };
            });
        }

        /// <summary>
        /// The rows of a /proc/net table, its heading left out, split into their columns.
        /// </summary>
        private static IEnumerable<string[]> ProcTable(string name) {
            return File.ReadAllLines(Path.Combine("/proc/net", name)).Skip(1)
                .Select(line => line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries));
        }

        /// <summary>
        /// /proc/net/route writes each IPv4 address as the hex of its 32 bits in memory order.
        /// </summary>
        private static string RouteAddress(string hex) {
            return new IPAddress(long.Parse(hex, NumberStyles.HexNumber)).ToString();
        }

        /// <summary>
        /// The ARP entry's type from its flags: ATF_PERM (4) is static, ATF_COM (2) dynamic.
        /// </summary>
        private static string ArpType(string flags) {
            int value = Convert.ToInt32(flags, 16);
            return (value & 4) != 0 ? "static" : (value & 2) != 0 ? "dynamic" : "invalid";
        }

        public int GetAddressTranslationTableInfo(ref object pvarAddressTranslationTableInfo) {
            return Fill(ref pvarAddressTranslationTableInfo, ProcTable("arp")
                .Select(c => new object[] { c[5], c[3], c[0], ArpType(c[2]) }));
        }

        public int GetIcmpInfo(ref object pvarIcmpInfo) {
            IcmpV4Statistics icmp = Global.GetIcmpV4Statistics();
            return Fill(ref pvarIcmpInfo, typeof(IcmpV4Statistics).GetProperties()
                .Where(property => property.Name.EndsWith("Received"))
                .Select(property => {
                    string name = property.Name.Substring(0, property.Name.Length - "Received".Length);
                    return new object[] { name, property.GetValue(icmp, null),
                        typeof(IcmpV4Statistics).GetProperty(name + "Sent").GetValue(icmp, null) };
                }));
        }

        public int GetInterfacesTableInfo(ref object pvarIfcTableInfo) {
            return Fill(ref pvarIfcTableInfo, NetworkInterface.GetAllNetworkInterfaces().Select(n => {
                IPv4InterfaceProperties properties = n.GetIPProperties().GetIPv4Properties();
                IPv4InterfaceStatistics statistics = n.GetIPv4Statistics();
                return new object[] { properties.Index, n.Name, n.NetworkInterfaceType.ToString(),
                    properties.Mtu, n.Speed, n.GetPhysicalAddress().ToString(),
                    n.OperationalStatus.ToString(), statistics.BytesReceived, statistics.BytesSent };
            }));
        }

        public int GetIpAddressTableInfo(ref object pvarIpAddrTableInfo) {
            return Fill(ref pvarIpAddrTableInfo, NetworkInterface.GetAllNetworkInterfaces()
                .SelectMany(n => {
                    IPInterfaceProperties properties = n.GetIPProperties();
                    return properties.UnicastAddresses.Where(a => a.Address.AddressFamily == AddressFamily.InterNetwork)
                        .Select(a => new object[] { a.Address.ToString(), properties.GetIPv4Properties().Index,
                            a.IPv4Mask.ToString() });
                }));
        }

        public int GetIpInfo(ref object pvarIpInfo) {
            return Fill(ref pvarIpInfo, Counters(Global.GetIPv4GlobalStatistics()));
        }

        public int GetIpRoutingTableInfo(ref object pvarIpRoutingTableInfo) {
            return Fill(ref pvarIpRoutingTableInfo, ProcTable("route")
                .Select(c => new object[] { RouteAddress(c[1]), RouteAddress(c[7]), RouteAddress(c[2]), c[0],
                    int.Parse(c[6], CultureInfo.InvariantCulture) }));
        }

        public int GetTcpConnectTableInfo(ref object pvarTcpConnTableInfo) {
            return Fill(ref pvarTcpConnTableInfo, Global.GetActiveTcpConnections()
                .Select(c => new object[] { c.State.ToString(), c.LocalEndPoint.Address.ToString(), c.LocalEndPoint.Port,
                    c.RemoteEndPoint.Address.ToString(), c.RemoteEndPoint.Port }));
        }

        public int GetTcpInfo(ref object pvarTcpInfo) {
            return Fill(ref pvarTcpInfo, Counters(Global.GetTcpIPv4Statistics()));
        }

        public int GetUdpConnectTableInfo(ref object pvarUdpConnTableInfo) {
            return Fill(ref pvarUdpConnTableInfo, Global.GetActiveUdpListeners()
                .Select(e => new object[] { e.Address.ToString(), e.Port }));
        }

        public int GetUdpInfo(ref object pvarUdpInfo) {
            return Fill(ref pvarUdpInfo, Counters(Global.GetUdpIPv4Statistics()));
        }

        public int TcpConnectionBlackListAdd(string strLocalAddress, int lLocalPort, string strRemoteAddress, int lRemotePort, int lFlags) {
            blackList.Add(new object[] { strLocalAddress, lLocalPort, strRemoteAddress, lRemotePort, lFlags });
            return 0;
        }

        public int TcpConnectionBlackListDel(string strLocalAddress, int lLocalPort, string strRemoteAddress, int lRemotePort, int lFlags) {
            object[] entry = { strLocalAddress, lLocalPort, strRemoteAddress, lRemotePort, lFlags };
            int index = blackList.FindIndex(e => e.SequenceEqual(entry));
            if (index < 0) {
                return E_FAIL;
            }
            blackList.RemoveAt(index);
            return 0;
        }

        public int TcpConnectionBlackListGetInfo(ref object pvarTcpConnectionBlackListInfo) {
            return Fill(ref pvarTcpConnectionBlackListInfo, blackList);
        }

        /// <summary>
        /// iproute2's ss closes the sockets that its filter matches and lists them, so an empty
        /// listing means that none matched. lFlags has no meaning here.
        /// </summary>
        public int TcpConnectionReset(string strLocalAddress, int lLocalPort, string strRemoteAddress, int lRemotePort, int lFlags) {
            ProcessStartInfo startInfo = new ProcessStartInfo("ss", string.Format(CultureInfo.InvariantCulture,
                "-K -H -t src {0} sport = :{1} dst {2} dport = :{3}", strLocalAddress, lLocalPort, strRemoteAddress, lRemotePort));
            startInfo.UseShellExecute = false;
            startInfo.RedirectStandardOutput = true;
            using (Process ss = Process.Start(startInfo)) {
                string closed = ss.StandardOutput.ReadToEnd();
                ss.WaitForExit();
                return ss.ExitCode == 0 && closed.Trim().Length > 0 ? 0 : E_FAIL;
            }
        }

        public void AboutBox() {
            MessageBox.Show("SKSystemInfo stand-in: this machine's network tables, read without Windows COM.",
                "About SKSystemInfo");
        }
    }
}
