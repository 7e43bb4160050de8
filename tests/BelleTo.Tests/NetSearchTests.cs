/*
 * Checks the network search. A broadcast against a running StandIn must yield each of its four
 * modules, and each module parser must reject datagrams that are too short or belong to another
 * module type or protocol.
 */
using System.Linq;
using System.Text;
using System.Threading;
using BelleTo.Net;
using Xunit;

namespace BelleTo.Tests
{
    public class NetSearchTests
    {
        [Fact]
        public void BroadcastFindsEachModuleOfTheReader()
        {
            using (new StandIn())
            {
                NetBroadcast search = new NetBroadcast();
                int deviceOn = 0;
                // Counted with Interlocked because the event may be raised off the test's thread,
                // and one DeviceOn is expected per module.
                search.NetEvent += (s, e) => { if (e.Status == NetState.DeviceOn && e.Param is NetParam) Interlocked.Increment(ref deviceOn); };
                // As FormConnect does: broadcast, wait two seconds, read the result, close.
                search.Broadcast();
                Thread.Sleep(2000);
                // Sorting by type letter makes the order independent of when each reply came in.
                var found = search.BctParamArray.OrderBy(p => p.TypeString).Select(p => string.Join("|", p.TypeString, p.IP, p.MAC, p.DEV, p.VER)).ToArray();
                search.Close();
                string ip = StandIn.Host;
                // The UsrNet model is padded with NULs to 19 characters, the size of its Title
                // field.
                Assert.Equal(new[]
                {
                    string.Join("|", "A", ip, "5E45A2000003", "AD8285", "1.0"),
                    string.Join("|", "H", ip, "5E45A2000002", "AD-NCH", "1.5"),
                    string.Join("|", "U", ip, "5E45A2000001", "AD-NET".PadRight(19, '\0'), "1.2.3.4"),
                    string.Join("|", "W", ip, "5E45A2000004", "AD-WIFI-01", "1.0.1"),
                }, found);
                Assert.Equal(4, deviceOn);
            }
        }

        [Fact]
        public void ParsersTurnAwayShortOrForeignDatagrams()
        {
            // This is the header of a 36-byte UsrNet answer, and only its first 35 bytes, one
            // short, go into the list below.
            byte[] usrNet = new byte[36];
            usrNet[0] = 0xFF; usrNet[1] = 36; usrNet[2] = 0x01;
            byte[] chShort = new byte[31];
            chShort[16] = 0x84; chShort[29] = 4;
            // The AD8285 case with length byte 9 claims text up to offset 15 of a 7-byte packet,
            // so the bounds check refuses it. The 0x82 frame holds its code, not 231, at offset 3.
            byte[][] datagrams =
            {
                new byte[0],
                new byte[] { 0xFF, 36, 0x01 },
                usrNet.Take(35).ToArray(),
                chShort,
                Net.CH9121.NetDevCommCH.BuildCmdPacketByte(Net.CH9121.NetDevCommCH.CH9121_CFG_FLAG, Net.CH9121.NetDevCommCH.NAK_SEARCH, null, null, new byte[] { 10, 0, 0, 1, (byte)'C' }),
                new byte[] { 0x7C, 0xFF, 0xFF, 231, 0, 9, (byte)'1' },
                NetConvert.BuildCmdPacketByte(124, 1, 0x82, 0, Encoding.ASCII.GetBytes("1,2,3,4")),
                Encoding.ASCII.GetBytes("10.0.0.1,ACCF23"),
                Encoding.ASCII.GetBytes("10.0.0.1,ACCF23,HF-LPB100,1.0"),
            };
            // Each call gets a fresh NetParam, so one parser's result cannot mask another's.
            foreach (byte[] d in datagrams)
            {
                Assert.False(Net.UsrNet.NetDevParamUSearch.InputData(new NetParam(), d).IsBoardCasted);
                Assert.False(Net.CH9121.NetDevParamCHSearch.InputData(new NetParam(), d).IsBoardCasted);
                Assert.False(Net.AD8285.NetDevParamASearch.InputData(new NetParam(), d).IsBoardCasted);
                Assert.False(Net.UsrWifi.NetDevParamWSearch.InputData(new NetParam(), d).IsBoardCasted);
            }
        }
    }
}
