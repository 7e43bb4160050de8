using System;
using System.Collections.Generic;
using BelleTo.Net;

namespace BelleTo.Rcp
{
    /// <summary>
    /// Frames the bytes of a link into ProtocolPackets and keeps the reader's device information.
    /// The payloads it reads:
    /// - 0x82 device information (32 bytes): address low and high byte, mode (ASCII, 'I' for
    ///   ISO18000-6C), type, class, then the version in ASCII, zero-padded.
    /// - 0x20 tag report: the EPC of the tag.
    /// - 0x21 read reply: the words read.
    /// </summary>
    public class RcpBase
    {
        private readonly List<byte> rxBuffer = new List<byte>();

        public int Address { get; set; } = ProtocolPacket.Broadcast;
        public char Mode { get; set; }
        public byte Type { get; set; }
        public byte Class { get; set; }
        public string Version { get; set; } = "";

        /// <summary>Raised once for every good frame received.</summary>
        public event ProtocolEventHandler RxRspParsed;
        /// <summary>Raised with each frame about to be sent.</summary>
        public event ProtocolEventHandler TxRspParsed;

        /// <summary>
        /// Takes bytes as they come from the link: a frame may arrive in pieces, or several in one
        /// read. Bytes before a head are dropped, and so is a head whose frame fails the checksum.
        /// </summary>
        public void ReciveBytePkt(byte[] data)
        {
            List<byte[]> frames = new List<byte[]>();
            lock (rxBuffer)
            {
                rxBuffer.AddRange(data);
                while (true)
                {
                    int head = rxBuffer.IndexOf(ProtocolPacket.Head);
                    if (head < 0)
                    {
                        rxBuffer.Clear();
                        break;
                    }
                    rxBuffer.RemoveRange(0, head);
                    // head, address (2), code, type, length, payload, checksum
                    if (rxBuffer.Count < 7) break;
                    int size = 7 + rxBuffer[5];
                    if (rxBuffer.Count < size) break;
                    if (!NetConvert.XOR(rxBuffer, size))
                    {
                        rxBuffer.RemoveAt(0);
                        continue;
                    }
                    frames.Add(rxBuffer.GetRange(0, size).ToArray());
                    rxBuffer.RemoveRange(0, size);
                }
            }
            foreach (byte[] frame in frames)
            {
                ProtocolPacket packet = new ProtocolPacket(frame[1] | frame[2] << 8, frame[3], frame[4],
                    NetConvert.GetData(frame, 6, frame[5]));
                if (packet.Code == 0x82 && packet.Length > 30 && (packet.Type & 0x7F) == 0)
                {
                    Address = packet.Payload[0] | packet.Payload[1] << 8;
                    Mode = (char)packet.Payload[2];
                    Type = packet.Payload[3];
                    Class = packet.Payload[4];
                    Version = NetConvert.BytesToAscii(packet.Payload, 5);
                }
                RxRspParsed?.Invoke(this, new ProtocolEventArgs(packet, frame));
            }
        }

        public void ShowBytePack(ProtocolPacket packet)
        {
            TxRspParsed?.Invoke(this, new ProtocolEventArgs(packet, packet.ToArray()));
        }

        /// <summary>The tag of a 0x20 report, or the data of a 0x21 read reply.</summary>
        public TagInfo ParsePacket(ProtocolPacket packet)
        {
            TagInfo tag = new TagInfo();
            switch (packet.Code)
            {
                case 0x20:
                    tag.EPC = NetConvert.ByteArrayToHexString(packet.Payload);
                    break;
                case 0x21:
                    tag.DataString = NetConvert.ByteArrayToHexString(packet.Payload);
                    break;
            }
            return tag;
        }
    }
}
