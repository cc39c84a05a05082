#!/usr/bin/env python3
"""Stand-in for the time server time.windows.com: an NTP responder on 127.0.0.1:123 (root)
that answers every request with this machine's clock.  /etc/hosts maps time.windows.com to
127.0.0.1.  Usage: ntp_standin.py [port]"""
import socket, struct, sys, time

NTP_EPOCH = 2208988800  # seconds from 1900-01-01 to 1970-01-01


def main(port):
    sock = socket.socket(socket.AF_INET, socket.SOCK_DGRAM)
    sock.bind(("127.0.0.1", port))
    while True:
        data, addr = sock.recvfrom(512)
        if len(data) < 48:
            continue
        now = time.time() + NTP_EPOCH
        secs, frac = int(now), int((now % 1) * 2 ** 32)
        # LI 0, version 3, mode 4 (server), stratum 1; originate = client's transmit time.
        reply = struct.pack("!BBbb11I", 0x1C, 1, 0, -20, 0, 0, 0, secs, frac,
                            *struct.unpack("!II", data[40:48]), secs, frac, secs, frac)
        sock.sendto(reply, addr)


if __name__ == "__main__":
    main(int(sys.argv[1]) if len(sys.argv) > 1 else 123)
