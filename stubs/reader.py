#!/usr/bin/env python3
"""Stand-in for the RFID reader: a device, not rebuilt here.

It speaks the reader's frame over TCP (head 0x7C, address low and high byte, code, type,
payload length, payload, additive checksum) and answers each command from its own state:
  0x82  device information: the payload RcpBase reads (address, mode, type, class, version)
  0x81  work parameters: get (type 0x32) returns them, byte 1 is the work mode (0 = command mode)
A frame addressed to another reader is ignored; 0xFFFF reaches every reader.
"""
import argparse
import socket
import socketserver
import threading

HEAD = 0x7C
BROADCAST = 0xFFFF
TYPE, CLASS = 8, 1


def checksum(data):
    """The byte that makes the frame's bytes sum to 0 mod 256 (NetConvert.XOR)."""
    return -sum(data) & 0xFF


def frame(address, code, type_, payload=b""):
    body = bytes([HEAD, address & 0xFF, address >> 8, code, type_, len(payload)]) + bytes(payload)
    return body + bytes([checksum(body)])


def frames(buffer):
    """Takes the whole frames off the front of buffer (a bytearray); drops bytes before a head
    and heads whose checksum fails."""
    while True:
        start = buffer.find(HEAD)
        if start < 0:
            del buffer[:]
            return
        del buffer[:start]
        if len(buffer) < 7 or len(buffer) < 7 + buffer[5]:
            return
        size = 7 + buffer[5]
        if checksum(buffer[:size - 1]) != buffer[size - 1]:
            del buffer[:1]
            continue
        f = bytes(buffer[:size])
        del buffer[:size]
        yield f[1] | f[2] << 8, f[3], f[4], f[6:size - 1]


class Reader:
    def __init__(self, args):
        self.address = args.address
        self.mode = args.mode
        self.version = args.version
        self.lock = threading.Lock()
        self.params = bytearray(12)
        self.params[0] = 6

    def info(self):
        version = self.version.encode("ascii")[:27]
        return (bytes([self.address & 0xFF, self.address >> 8, ord(self.mode), TYPE, CLASS])
                + version + bytes(27 - len(version)))

    def handle(self, address, code, type_, payload):
        """The frames that answer one command."""
        if address not in (self.address, BROADCAST):
            return []
        reply = lambda t, p=b"": [frame(self.address, code, t, p)]
        with self.lock:
            if code == 0x82:
                return reply(0, self.info())
            if code == 0x81 and type_ == 0x32:
                return reply(0, self.params)
        return reply(1)


def serve_tcp(reader, host, port):
    class Handler(socketserver.BaseRequestHandler):
        def handle(self):
            buffer = bytearray()
            while True:
                data = self.request.recv(4096)
                if not data:
                    return
                buffer += data
                for command in list(frames(buffer)):
                    for f in reader.handle(*command):
                        self.request.sendall(f)

    socketserver.ThreadingTCPServer.allow_reuse_address = True
    socketserver.ThreadingTCPServer.daemon_threads = True
    server = socketserver.ThreadingTCPServer((host, port), Handler)
    print("reader stand-in on %s:%d" % (host, port), flush=True)
    server.serve_forever()


def main():
    p = argparse.ArgumentParser(description=__doc__, formatter_class=argparse.RawDescriptionHelpFormatter)
    p.add_argument("--host", default="127.0.0.1", help="address to listen on")
    p.add_argument("--port", type=int, default=49152, help="TCP port")
    p.add_argument("--address", type=int, default=1, help="reader address (0-65534)")
    p.add_argument("--mode", default="I", help="mode letter, I for ISO18000-6C")
    p.add_argument("--version", default="1.0.0", help="firmware version")
    args = p.parse_args()
    serve_tcp(Reader(args), args.host, args.port)


if __name__ == "__main__":
    main()
