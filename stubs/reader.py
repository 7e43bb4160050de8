#!/usr/bin/env python3
"""Stand-in for the RFID reader: a device, not rebuilt here.

It speaks the reader's frame (head 0x7C, address low and high byte, code, type, payload
length, payload, additive checksum) over TCP, and with --serial also on a pseudo-terminal;
it answers each command from its own state and the tags in its field (the payloads are those
RcpBase reads):
  0x82  device information: address, mode, type, class, version
  0x81  work parameters: get (type 0x32) returns them, byte 1 is the work mode (0 = command
        mode); set (0x31) stores the bytes given. In active mode (work mode not 0) it reports
        the tags by itself (code 0x20, type 2) at a steady pace; 0x34 00 pauses, 0x34 01 goes on
  0x20  inventory: a report (type 5, payload the EPC) per tag, then an end frame
  0x2D  select [mode][EPC length][EPC]: only that tag answers; length 0 clears the filter
  0x21  read and 0x22 write [access password (4)][bank][start word][word count][data]: on the
        selected tag, else the first; a wrong password or words past the bank give type 1
  0x50  the power; 0x51 sets it
A reply of type 0 is success. A frame addressed to another reader is ignored; 0xFFFF reaches
every reader.

Its network modules answer the searches of NetBroadcast on UDP, each with its own MAC and the
stand-in's IP: UsrNet (port 1500), CH9121 (50000), AD8285 and UsrWifi (48899). They keep the
settings that NetTranU, NetTranCH and NetTranW read and write: UsrNet its six blocks behind user
admin, password admin (a reset brings back the first ones), CH9121 its three blocks by MAC,
UsrWifi its AT settings after the handshake.

A tag is EPC[:TID[:USER[:PASSWORD]]] in hex, whole words (--tag, or a line of --tags FILE).
Its banks: 0 reserved (kill password, access password at words 2-3), 1 EPC (CRC, PC, the EPC
from word 2), 2 TID, 3 User.
"""
import argparse
import atexit
import os
import signal
import socket
import socketserver
import sys
import threading
import time
import tty

HEAD = 0x7C
BROADCAST = 0xFFFF
TYPE, CLASS = 8, 1
USRNET_MAC, USRNET_TITLE = "5E45A2000001", b"AD-NET"
CH_MAC, CH_FLAG, CH_NAME, CH_VERSION = "5E45A2000002", b"CH9121_CFG_FLAG", b"CH9121", 5
AD_MAC, AD_INFO = "5E:45:A2:00:00:03", "AD8285,1.0"
WIFI_MAC, WIFI_INFO = "5E:45:A2:00:00:04", "AD-WIFI-01,1.0.1,2"
# UsrNet settings blocks by the command that sets them: name and size
USRNET_BLOCKS = {0x05: ("base", 64), 0x06: ("data", 64), 0x21: ("heart", 32), 0x22: ("httpd", 32),
                 0x23: ("httphead", 128), 0x25: ("mqtt", 224)}
# GetParam, GetParamOther and GetParamMqtt read these blocks together.
USRNET_READS = {0x03: (0x05, 0x06), 0x20: (0x21, 0x22, 0x23), 0x24: (0x25,)}
USRNET_LOGIN = b"admin\0admin\0"
CH_BLOCKS = (("hw", 74), ("port1", 65), ("port2", 65))
WIFI_SETTINGS = {"WMODE": "AP", "UART": "57600,8,1,None,NFC", "NETP": "TCP,Server,49152,0.0.0.0",
                 "WAP": "11BGN,AD-WIFI,AUTO", "MID": "AD-WIFI-01", "VER": "1.0.1"}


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


class Tag:
    def __init__(self, text, index):
        parts = text.split(":") + [""] * 3
        epc = bytes.fromhex(parts[0])
        tid = bytes.fromhex(parts[1] or "E2801100%08X" % index)
        user = bytes.fromhex(parts[2] or "00" * 16)
        password = bytes.fromhex(parts[3] or "00000000")
        pc = (len(epc) // 2) << 11
        self.banks = [bytearray(4) + password, bytearray(2) + pc.to_bytes(2, "big") + epc,
                      bytearray(tid), bytearray(user)]

    @property
    def epc(self):
        return bytes(self.banks[1][4:4 + 2 * (self.banks[1][2] >> 3)])


class Reader:
    def __init__(self, args):
        self.address = args.address
        self.mode = args.mode
        self.version = args.version
        self.lock = threading.Lock()
        self.params = bytearray(12)
        self.params[0] = 6
        self.power = args.power
        self.paused = False
        self.filter = None
        self.tags = [Tag(t, i) for i, t in enumerate(args.tag)]
        if args.tags:
            with open(args.tags) as f:
                lines = [line.split("#")[0].strip() for line in f]
            self.tags += [Tag(t, len(self.tags) + i) for i, t in enumerate(l for l in lines if l)]

    def field(self):
        """The tags that the select filter lets through."""
        return [t for t in self.tags if self.filter is None or t.epc == self.filter]

    def reports(self):
        """The reports that active mode sends by itself now."""
        with self.lock:
            if self.params[1] == 0 or self.paused:
                return []
            return [frame(self.address, 0x20, 2, t.epc) for t in self.field()]

    def access(self, payload, write):
        """Reads or writes the words a 0x21/0x22 payload names; the reply's type and payload."""
        tags = self.field()
        if len(payload) < 7 or not tags:
            return 1, b""
        tag, bank, start, count = tags[0], payload[4], payload[5] * 2, payload[6] * 2
        if bank > 3 or payload[:4] != tag.banks[0][4:8] or start + count > len(tag.banks[bank]):
            return 1, b""
        if not write:
            return 0, bytes(tag.banks[bank][start:start + count])
        data = payload[7:7 + count]
        if len(data) != count:
            return 1, b""
        tag.banks[bank][start:start + count] = data
        return 0, b""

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
            if code == 0x81 and type_ == 0x31:
                self.params[:len(payload)] = payload
                self.paused = False
                return reply(0)
            if code == 0x20:
                return [frame(self.address, 0x20, 5, t.epc) for t in self.field()] + reply(0)
            if code == 0x34 and len(payload) == 1:
                self.paused = payload[0] == 0
                return reply(0)
            if code == 0x2D and len(payload) >= 2:
                self.filter = bytes(payload[2:2 + payload[1]]) if payload[1] else None
                return reply(0)
            if code in (0x21, 0x22):
                return reply(*self.access(payload, code == 0x22))
            if code == 0x50:
                return reply(0, bytes([self.power]))
            if code == 0x51 and len(payload) == 1:
                self.power = payload[0]
                return reply(0)
        return reply(1)


def serve(reader, recv, send):
    """Answers the commands that recv brings through send, and sends the tag reports of
    active mode meanwhile, while the link lasts."""
    lock = threading.Lock()

    def send_all(replies):
        with lock:
            for f in replies:
                send(f)

    def active():
        try:
            while True:
                time.sleep(0.3)
                send_all(reader.reports())
        except OSError:
            pass

    threading.Thread(target=active, daemon=True).start()
    buffer = bytearray()
    while True:
        data = recv()
        if not data:
            return
        buffer += data
        for command in list(frames(buffer)):
            send_all(reader.handle(*command))


def serve_serial(reader, link):
    """Serves the reader on a pseudo-terminal, linked as link (a /dev/ttyUSB name lists it
    among the serial ports)."""
    master, slave = os.openpty()
    tty.setraw(slave)
    if os.path.lexists(link):
        os.remove(link)
    os.symlink(os.ttyname(slave), link)
    atexit.register(os.remove, link)
    print("reader stand-in on %s" % link, flush=True)
    # The slave end stays open here, so the link lives on while the program closes and reopens it.
    threading.Thread(target=serve, args=(reader, lambda: os.read(master, 4096), lambda b: os.write(master, b)),
                     daemon=True).start()


class Modules:
    """The reader's four network modules, as the search of NetBroadcast finds them: each answers
    its own search with its own MAC and the stand-in's IP address."""

    def __init__(self, ip):
        self.ip = socket.inet_aton(ip)
        self.ip_text = ip
        self.lock = threading.Lock()
        self.usrnet = self.usrnet_first()
        self.ch = {name: bytes((i * 7 + len(name)) & 0xFF for i in range(size)) for name, size in CH_BLOCKS}
        self.wifi = dict(WIFI_SETTINGS)

    @staticmethod
    def usrnet_first():
        """The UsrNet settings blocks as the module comes (after a reset too)."""
        return {cmd: name.encode().ljust(size, b"\0") for cmd, (name, size) in USRNET_BLOCKS.items()}

    def usrnet_command(self, data):
        """A UsrNet command: 0xFF, length, command, MAC (6), user (6), password (6), [block], sum."""
        if len(data) < 22 or data[0] != 0xFF or sum(data[1:-1]) & 0xFF != data[-1]:
            return None
        cmd, credentials, block = data[2], data[9:21], data[21:-1]
        result = lambda ok: bytes([0xFF, 0x01, cmd, ord("K" if ok else "P")])
        if credentials != USRNET_LOGIN:
            return result(False)
        if cmd in USRNET_READS:
            return b"".join(self.usrnet[c] for c in USRNET_READS[cmd])
        if cmd in self.usrnet and len(block) == len(self.usrnet[cmd]):
            self.usrnet[cmd] = bytes(block)
            return result(True)
        if cmd == 0x0B:
            self.usrnet = self.usrnet_first()
            return result(True)
        # 0x02 restarts and 0x04 saves.
        return result(cmd in (0x02, 0x04))

    def ch_command(self, data):
        """A CH9121 command: flag (16), command, MAC (6), local MAC (6), [length, arguments]."""
        if len(data) < 29 or data[17:23] != bytes.fromhex(CH_MAC):
            return None
        head = CH_FLAG.ljust(16, b"\0")
        if data[16] == 2:
            return (head + bytes([0x82]) + data[17:29] + bytes([sum(s for _, s in CH_BLOCKS)])
                    + b"".join(self.ch[name] for name, _ in CH_BLOCKS))
        if data[16] == 1:
            args, start = data[30:30 + data[29]], 0
            for name, size in CH_BLOCKS:
                self.ch[name] = bytes(args[start:start + size]).ljust(size, b"\0")
                start += size
            return head + bytes([0x81]) + data[17:29]
        return None

    def wifi_command(self, text):
        """An AT command of the UsrWifi module: AT+NAME asks, AT+NAME=value sets."""
        if text == "+ok":
            return "+ok"
        name, _, value = text[3:].partition("=")
        if not text.startswith("AT+") or name not in self.wifi:
            return "+ERR=-2"
        if value:
            self.wifi[name] = value
            return "+ok"
        return "+ok=" + self.wifi[name]

    def answer(self, port, data):
        """The reply to a datagram on port, or None."""
        with self.lock:
            return self.answer_locked(port, data)

    def answer_locked(self, port, data):
        if port == 1500 and data == bytes([0xFF, 0x01, 0x01, 0x02]):
            # UsrNet: 0xFF, length 36, 0x01, then IP, MAC, firmware version, title (19 bytes)
            return (bytes([0xFF, 36, 0x01]) + self.ip + bytes.fromhex(USRNET_MAC)
                    + bytes([1, 2, 3, 4]) + USRNET_TITLE.ljust(19, b"\0"))
        if port == 50000 and data[:15] == CH_FLAG and len(data) > 16 and data[16] == 4:
            # CH9121: flag, 0x84, MAC, local MAC, block length, block (IP, name), version byte
            block = self.ip + CH_NAME
            return (CH_FLAG.ljust(16, b"\0") + bytes([0x84]) + bytes.fromhex(CH_MAC) + bytes(6)
                    + bytes([len(block)]) + block + bytes([CH_VERSION]))
        if port == 48899 and data == b"HF-A11ASSISTHREAD":
            return ("%s,%s,%s" % (self.ip_text, WIFI_MAC, WIFI_INFO)).encode()
        if port == 48899 and any(code == 231 for _, code, _, _ in frames(bytearray(data))):
            return frame(BROADCAST, 231, 0, ("%s,%s,%s" % (self.ip_text, AD_MAC, AD_INFO)).encode())
        if port == 1500:
            return self.usrnet_command(data)
        if port == 50000 and data[:15] == CH_FLAG:
            # Its replies come in the commands' frame of 285 bytes.
            reply = self.ch_command(data)
            return reply and reply.ljust(285, b"\0")
        if port == 48899 and data[:1] in (b"A", b"+"):
            return (self.wifi_command(data.decode("ascii", "replace").strip()) + "\r\n\r\n").encode()
        return None


def serve_udp(modules, port):
    sock = socket.socket(socket.AF_INET, socket.SOCK_DGRAM)
    sock.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    # Bound to every address of the stand-in's host, so that broadcasts reach it.
    sock.bind(("", port))

    def loop():
        while True:
            data, peer = sock.recvfrom(2048)
            reply = modules.answer(port, data)
            if reply:
                sock.sendto(reply, peer)

    threading.Thread(target=loop, daemon=True).start()


def serve_tcp(reader, host, port):
    class Handler(socketserver.BaseRequestHandler):
        def handle(self):
            serve(reader, lambda: self.request.recv(4096), self.request.sendall)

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
    p.add_argument("--power", type=int, default=26, help="transmit power")
    p.add_argument("--tag", action="append", default=[], help="a tag: EPC[:TID[:USER[:PASSWORD]]] in hex")
    p.add_argument("--tags", help="a file of tags, one a line in the form of --tag")
    p.add_argument("--serial", help="also serve on a pseudo-terminal linked here, e.g. /dev/ttyUSB9")
    args = p.parse_args()
    reader = Reader(args)
    signal.signal(signal.SIGTERM, lambda *_: sys.exit(0))
    if args.serial:
        serve_serial(reader, args.serial)
    modules = Modules(args.host)
    for port in (1500, 50000, 48899):
        serve_udp(modules, port)
    serve_tcp(reader, args.host, args.port)


if __name__ == "__main__":
    main()
