/*
 * Tests ADComm against a StandIn reader over TCP: each test starts one, links through Connect and
 * checks the replies as they arrive through ADComm's events. The event handlers fill the lists
 * that the helper methods search, so replies are read from those lists rather than taken from
 * return values.
 */
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using BelleTo.Demo.Quick;
using BelleTo.Net;
using BelleTo.Rcp;
using BelleTo.Sio;
using Xunit;

namespace BelleTo.Tests
{
    /// <summary>ADComm.cs as a C# caller uses it, against the reader stand-in over TCP.</summary>
    public class ADCommTests
    {
        private const string Tag1 = "E20000000000000000000001";
        private const string Tag2 = "E20000000000000000000002";
        /// <summary>
        /// statuses and received are filled by handlers that may run on the link's receive thread,
        /// hence the locks around them.
        /// </summary>
        private readonly List<int> statuses = new List<int>();
        private readonly List<ProtocolEventArgs> received = new List<ProtocolEventArgs>();
        private readonly List<ProtocolEventArgs> sent = new List<ProtocolEventArgs>();

        private void Connect()
        {
            ADComm.InitSio(1);
            ADComm.OnStatus += (s, e) => { lock (statuses) statuses.Add(e.Status); };
            ADComm.RxRspParsed += (s, e) => { lock (received) received.Add(e); };
            ADComm.TxRspParsed += (s, e) => sent.Add(e);
            Assert.True(ADComm.ConnectSio(StandIn.Host, StandIn.Port));
        }

        /// <summary>
        /// Runs one inventory and returns its EPCs in report order. The wait polls up to 50 times
        /// at 20 ms each, about one second in all, for the frame that ends the inventory.
        /// </summary>
        private List<string> Inventory()
        {
            lock (received) received.Clear();
            Assert.True(ADComm.InventoryTags());
            // Reports come first, then the frame that ends the inventory.
            for (int i = 0; i < 50 && !Received(e => e.Protocol.Code == 0x20 && e.Protocol.Type == 0); i++) Thread.Sleep(20);
            lock (received) return received.Where(e => e.Protocol.Type == 5).Select(e => ADComm.RcpBase.ParsePacket(e.Protocol).EPC).ToList();
        }

        private bool Received(System.Func<ProtocolEventArgs, bool> match)
        {
            lock (received) return received.Any(match);
        }

        /// <summary>
        /// Throws if no reply with this code has been received.
        /// </summary>
        private ProtocolPacket LastReply(byte code)
        {
            lock (received) return received.Last(e => e.Protocol.Code == code).Protocol;
        }

        [Fact]
        public void CommandsReachTheReaderAndTheirRepliesTheCaller()
        {
            // The options set the reader's address, mode and version and the two tags it reports,
            // all of which are read back below.
            using (new StandIn("--address 7 --mode I --version 2.1.0 --tag " + Tag1 + " --tag " + Tag2))
            {
                Connect();
                Assert.True(ADComm.IsConnectedSio);
                Assert.Contains((int)StatusType.Connected, statuses);

                Assert.True(ADComm.GetBaseInformation());
                Assert.True(ADComm.IsConnectedDevice && ADComm.IsGetInfomation);
                Assert.Equal("7 I 8 1 2.1.0", string.Join(" ", ADComm.RcpBase.Address, ADComm.RcpBase.Mode, ADComm.RcpBase.Type, ADComm.RcpBase.Class, ADComm.RcpBase.Version));
                Assert.True(ADComm.GetBaseParams());
                Assert.Equal(0, LastReply(0x81).Payload[1]);

                Assert.Equal(new[] { Tag1, Tag2 }, Inventory());
                // Mode I sends mode byte 0, then the EPC's length and the EPC.
                Assert.True(ADComm.SelectMatchEpc(NetConvert.HexStringToByteArray(Tag2)));
                // Tag2 is 24 hex digits, so 12 bytes, which gives the length byte 0C after mode
                // byte 00.
                Assert.Equal("000C" + Tag2, NetConvert.ByteArrayToHexString(sent.Last().Protocol.Payload));
                // Once Tag2 is selected only it is reported, and unselecting brings both back.
                Assert.Equal(new[] { Tag2 }, Inventory());
                Assert.True(ADComm.UnSelectMatchEpc());
                Assert.Equal(new[] { Tag1, Tag2 }, Inventory());

                Assert.True(ADComm.SetPower(17));
                Assert.True(ADComm.GetPower());
                // The power that was set is read back as the first payload byte of the 0x50 reply.
                Assert.Equal(17, LastReply(0x50).Payload[0]);

                ADComm.DisConnectSio();
                Assert.False(ADComm.IsConnectedSio);
                Assert.Contains((int)StatusType.Disconnected, statuses);
            }
        }

        [Fact]
        public void SelectSendsOnlyEpcsOfOneToSixteenBytes()
        {
            using (new StandIn("--mode S"))
            {
                Connect();
                Assert.True(ADComm.GetBaseInformation());
                // Drops the frame GetBaseInformation sent, so only the select attempts are
                // counted.
                sent.Clear();
                // Empty and 17-byte EPCs return false without sending anything.
                Assert.False(ADComm.SelectMatchEpc(new byte[0]));
                Assert.False(ADComm.SelectMatchEpc(new byte[17]));
                Assert.Empty(sent);
                // Any other mode than I sends mode byte 2.
                Assert.True(ADComm.SelectMatchEpc(new byte[16]));
                // 16 is the EPC length, the largest one accepted.
                Assert.Equal(new byte[] { 2, 16 }, Assert.Single(sent).Protocol.Payload.Take(2));
                ADComm.DisConnectSio();
            }
        }

        [Fact]
        public void SendProtocolWithoutALinkReturnsFalse()
        {
            ADComm.InitSio(1);
            // No ConnectSio call precedes this, so no link exists.
            Assert.False(ADComm.SendProtocol(new ProtocolPacket(0x82, 0x32)));
        }
    }
}
