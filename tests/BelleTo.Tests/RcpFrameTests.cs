/*
 * Checks the reader protocol framing. ProtocolPacket.ToArray must produce frames whose bytes sum
 * to zero, and RcpBase.ReciveBytePkt must reassemble frames both across and within reads. The
 * parser must also drop frames with a bad checksum and fill in reader details from a device info
 * reply.
 */
using System.Collections.Generic;
using BelleTo.Rcp;
using Xunit;

namespace BelleTo.Tests
{
    public class RcpFrameTests
    {
        /// <summary>
        /// Two ready frames reused by several tests: code 0x81 with payload 6, 0, and code 0x50
        /// with payload 26, both sent to address 7.
        /// </summary>
        private static readonly byte[] Info = new ProtocolPacket(7, 0x81, 0x00, new byte[] { 6, 0 }).ToArray();
        private static readonly byte[] Power = new ProtocolPacket(7, 0x50, 0x00, new byte[] { 26 }).ToArray();

        /// <summary>
        /// Each call uses a fresh parser, so no bytes carry over between tests, and it collects
        /// packets in the order RxRspParsed raises them.
        /// </summary>
        private static List<ProtocolPacket> Feed(params byte[][] reads)
        {
            RcpBase rcp = new RcpBase();
            List<ProtocolPacket> parsed = new List<ProtocolPacket>();
            rcp.RxRspParsed += (s, e) => parsed.Add(e.Protocol);
            foreach (byte[] read in reads) rcp.ReciveBytePkt(read);
            return parsed;
        }

        /// <summary>
        /// Checksum example: 7C+07+00+81+00+02+06+00 is 0x10C, whose low byte 0x0C plus 0xF4 gives
        /// 0x100, which is zero as a byte.
        /// </summary>
        [Fact]
        public void ToArrayBuildsTheFrame()
        {
            // head, address low/high, code, type, length, payload, checksum (bytes sum to 0)
            Assert.Equal(new byte[] { 0x7C, 0x07, 0x00, 0x81, 0x00, 0x02, 0x06, 0x00, 0xF4 }, Info);
            // Without an address the packet goes to every reader.
            Assert.Equal(new byte[] { 0x7C, 0xFF, 0xFF, 0x82, 0x32, 0x00, 0xD2 }, new ProtocolPacket(0x82, 0x32).ToArray());
        }

        [Fact]
        public void FrameSplitOverReadsIsParsedOnceWhole()
        {
            // A stray 0x00 comes before the head and the frame is cut across three reads, yet
            // exactly one packet must come out.
            List<ProtocolPacket> parsed = Feed(new byte[] { 0x00, 0x7C, 0x07, 0x00 }, new byte[] { 0x81, 0x00, 0x02, 0x06 }, new byte[] { 0x00, 0xF4 });
            ProtocolPacket p = Assert.Single(parsed);
            Assert.Equal(7, p.Address);
            Assert.Equal(0x81, p.Code);
            Assert.Equal(new byte[] { 6, 0 }, p.Payload);
        }

        [Fact]
        public void TwoFramesInOneReadAreBothParsed()
        {
            byte[] both = new byte[Info.Length + Power.Length];
            Info.CopyTo(both, 0);
            Power.CopyTo(both, Info.Length);
            List<ProtocolPacket> parsed = Feed(both);
            Assert.Equal(new[] { 0x81, 0x50 }, parsed.ConvertAll(p => (int)p.Code));
        }

        [Fact]
        public void FrameWithBadChecksumIsDropped()
        {
            byte[] bad = (byte[])Info.Clone();
            // Flipping the checksum's low bit turns 0xF4 into 0xF5 and makes the sum 1 instead of
            // 0, yet the Power frame that follows must still be found.
            bad[bad.Length - 1] ^= 0x01;
            List<ProtocolPacket> parsed = Feed(bad, Power);
            Assert.Equal(0x50, Assert.Single(parsed).Code);
        }

        [Fact]
        public void DeviceInfoReplyFillsTheReaderInfo()
        {
            byte[] payload = new byte[32];
            // The 32-byte payload starts with 07 01, 'I', 8, 1 and the text 2.1, followed by zeros
            // that must not appear in Version.
            new byte[] { 0x07, 0x01, (byte)'I', 8, 1, (byte)'2', (byte)'.', (byte)'1' }.CopyTo(payload, 0);
            RcpBase rcp = new RcpBase();
            rcp.ReciveBytePkt(new ProtocolPacket(0x107, 0x82, 0x00, payload).ToArray());
            Assert.Equal(0x107, rcp.Address);
            Assert.Equal('I', rcp.Mode);
            Assert.Equal(8, rcp.Type);
            Assert.Equal(1, rcp.Class);
            Assert.Equal("2.1", rcp.Version);
        }
    }
}
