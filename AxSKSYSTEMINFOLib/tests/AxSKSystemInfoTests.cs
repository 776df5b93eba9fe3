/*
 * Tests that each make an AxSKSystemInfo, call one of its members and check the returned status
 * and filled table against state the test sets up itself: a loopback TCP connection, a bound UDP
 * port, blacklist entries or an open dialog. Created and Rows are shared helpers. Rows turns the
 * two-dimensional array that a Get...Info call leaves in its ref argument into one object[] per
 * row, so assertions can match fields by index. Each test disposes its control through using.
 */
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using AxSKSYSTEMINFOLib;
using Xunit;

namespace AxSKSYSTEMINFOLib.Tests {
    public class AxSKSystemInfoTests {
        /// <summary>
        /// CreateControl runs before the control is returned; the first test shows that a member
        /// called without this step throws InvalidActiveXStateException.
        /// </summary>
        private static AxSKSystemInfo Created() {
            AxSKSystemInfo control = new AxSKSystemInfo();
            control.CreateControl();
            return control;
        }

        /// <summary>
        /// The rows of a table that a Get...Info call filled: dimension 1 rows, dimension 2 fields.
        /// </summary>
        private static List<object[]> Rows(object table) {
            // The cast fails if the call left anything but object[,]; a 0 by 0 array gives an
            // empty list.
            object[,] array = (object[,])table;
            return Enumerable.Range(0, array.GetLength(0))
                .Select(i => Enumerable.Range(0, array.GetLength(1)).Select(j => array[i, j]).ToArray()).ToList();
        }

        [Fact]
        public void CallBeforeTheControlExistsThrowsNamingTheMember() {
            using (AxSKSystemInfo control = new AxSKSystemInfo()) {
                object table = null;
                AxHost.InvalidActiveXStateException thrown =
                    Assert.Throws<AxHost.InvalidActiveXStateException>(() => control.GetTcpConnectTableInfo(ref table));
                Assert.Contains("GetTcpConnectTableInfo", thrown.ToString());
            }
        }

        [Fact]
        public void TcpConnectTableListsALoopbackConnection() {
            // Port 0 lets the system pick a free port, read back from LocalEndpoint once Start has
            // run.
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            using (AxSKSystemInfo control = Created())
            using (TcpClient client = new TcpClient("127.0.0.1", ((IPEndPoint)listener.LocalEndpoint).Port)) {
                // The client's local port picks out this connection among any others open on the
                // machine.
                int localPort = ((IPEndPoint)client.Client.LocalEndPoint).Port;
                object table = null;
                Assert.Equal(0, control.GetTcpConnectTableInfo(ref table));
                // Fields are matched by index: 0 state, 1 local address, 2 local port, 4 remote
                // port.
                Assert.Contains(Rows(table), row => row[0].Equals("Established") && row[1].Equals("127.0.0.1")
                    && row[2].Equals(localPort) && row[4].Equals(((IPEndPoint)listener.LocalEndpoint).Port));
            }
            listener.Stop();
        }

        [Fact]
        public void UdpConnectTableListsABoundPort() {
            using (AxSKSystemInfo control = Created())
            using (UdpClient udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0))) {
                object table = null;
                Assert.Equal(0, control.GetUdpConnectTableInfo(ref table));
                // Only the port at index 1 is matched, so the row passes whatever address the
                // table reports.
                Assert.Contains(Rows(table), row => row[1].Equals(((IPEndPoint)udp.Client.LocalEndPoint).Port));
            }
        }

        [Fact]
        public void BlackListKeepsEntriesUntilTheSameFiveValuesDeleteThem() {
            using (AxSKSystemInfo control = Created()) {
                // The two entries differ in both ports, so a delete must match all five values to
                // remove the right one.
                Assert.Equal(0, control.TcpConnectionBlackListAdd("127.0.0.1", 1000, "127.0.0.2", 2000, 0));
                Assert.Equal(0, control.TcpConnectionBlackListAdd("127.0.0.1", 1001, "127.0.0.2", 2001, 0));
                // A later handle request tries to make the control again; the entries stay.
                Assert.Equal(System.IntPtr.Zero, control.Handle);
                object table = null;
                control.TcpConnectionBlackListGetInfo(ref table);
                Assert.Equal(2, Rows(table).Count);

                Assert.Equal(0, control.TcpConnectionBlackListDel("127.0.0.1", 1000, "127.0.0.2", 2000, 0));
                control.TcpConnectionBlackListGetInfo(ref table);
                // Exactly one row must remain, equal field by field to the second entry, with the
                // ports and flags compared as boxed ints.
                Assert.Equal(new object[] { "127.0.0.1", 1001, "127.0.0.2", 2001, 0 }, Rows(table).Single());
                // The same five values again find no entry, so a negative status is expected.
                Assert.True(control.TcpConnectionBlackListDel("127.0.0.1", 1000, "127.0.0.2", 2000, 0) < 0);
            }
        }

        [Fact]
        public void TcpConnectionResetEndsALiveConnectionOnly() {
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int serverPort = ((IPEndPoint)listener.LocalEndpoint).Port;
            using (AxSKSystemInfo control = Created())
            using (TcpClient client = new TcpClient("127.0.0.1", serverPort))
            using (Socket peer = listener.AcceptSocket()) {
                int clientPort = ((IPEndPoint)client.Client.LocalEndPoint).Port;
                Assert.Equal(0, control.TcpConnectionReset("127.0.0.1", clientPort, "127.0.0.1", serverPort, 0));
                peer.ReceiveTimeout = 5000;
                int read = 0;
                // A reset shows on the peer either as a SocketException from Receive or as a
                // zero-byte read.
                Assert.True(Record.Exception(() => read = peer.Receive(new byte[1])) is SocketException || read == 0);
                // The connection is already gone, so resetting the same four values expects a
                // negative status.
                Assert.True(control.TcpConnectionReset("127.0.0.1", clientPort, "127.0.0.1", serverPort, 0) < 0);
            }
            listener.Stop();
        }

        [Fact]
        public void ShowAboutBoxReachesTheControlsDialog() {
            using (AxSKSystemInfo control = Created())
            using (Timer closer = new Timer { Interval = 200 }) {
                string shown = null;
                closer.Tick += (sender, e) => {
                    // The handler fires every 200 ms until a form appears; if none is found, shown
                    // stays null and the assertion fails.
                    Form box = Application.OpenForms.Cast<Form>().FirstOrDefault();
                    if (box != null) {
                        shown = box.Text;
                        box.Close();
                    }
                };
                closer.Start();
                control.ShowAboutBox();
                Assert.Equal("About SKSystemInfo", shown);
            }
        }
    }
}
