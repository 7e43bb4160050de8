using System;
using BelleTo.Net;

namespace BelleTo.Rcp
{
    /// <summary>
    /// One frame of the reader protocol: head 0x7C, address (low byte first), code, type, payload
    /// length, payload, and the additive checksum of NetConvert.XOR. A reply whose Type has its low
    /// seven bits 0 reports success.
    /// </summary>
    public class ProtocolPacket
    {
        public const byte Head = 124;
        /// <summary>Address of a packet built without one: every reader answers it.</summary>
        public const int Broadcast = 0xFFFF;

        public int Address { get; set; }
        public byte Code { get; set; }
        public byte Type { get; set; }
        public byte[] Payload { get; set; }
        public int Length { get { return Payload.Length; } }

        public ProtocolPacket(byte code, byte type) : this(Broadcast, code, type, null) { }

        public ProtocolPacket(int address, byte code, byte type) : this(address, code, type, null) { }

        public ProtocolPacket(int address, byte code, byte type, byte[] payload)
        {
            Address = address;
            Code = code;
            Type = type;
            Payload = payload ?? new byte[0];
        }

        public byte[] ToArray()
        {
            return NetConvert.BuildCmdPacketByte(Head, Address, Code, Type, Payload);
        }
    }

    public delegate void ProtocolEventHandler(object sender, ProtocolEventArgs e);

    public class ProtocolEventArgs : EventArgs
    {
        public ProtocolPacket Protocol { get; private set; }
        /// <summary>The frame's bytes.</summary>
        public byte[] Data { get; private set; }

        public ProtocolEventArgs(ProtocolPacket protocol, byte[] data)
        {
            Protocol = protocol;
            Data = data;
        }
    }
}
