#!/usr/bin/env python3
"""Stand-in for a PBX's CDR port (002 DranoliaTCPIP): a small working replacement, not the PBX.

Usage: pbx_cdr_server.py PORT RECORDS_FILE
Listens on 127.0.0.1:PORT. On connect it sends "Welcome"; each ENQ (0x05) is answered with the
next line of RECORDS_FILE followed by EOT (0x04), or with NAK (0x15) once none is left; ACKs (0x06)
are read and counted. Each connection, ENQ and ACK is logged on stdout. The line is dropped at once (TCP reset)
when this process ends, as when a PBX goes away.
"""
import socket
import struct
import sys

ENQ, ACK, EOT, NAK = b"\x05", b"\x06", b"\x04", b"\x15"


def serve(port, records):
    listener = socket.socket(socket.AF_INET, socket.SOCK_STREAM)
    listener.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    listener.bind(("127.0.0.1", port))
    listener.listen(1)
    print("listening", flush=True)
    while True:
        conn, _ = listener.accept()
        print("connected", flush=True)
        conn.setsockopt(socket.SOL_SOCKET, socket.SO_LINGER, struct.pack("ii", 1, 0))
        conn.sendall(b"Welcome")
        while True:
            try:
                data = conn.recv(1024)
            except OSError:
                data = b""
            if not data:
                break
            for byte in data:
                if bytes([byte]) == ENQ:
                    print("ENQ", flush=True)
                    conn.sendall(records.pop(0).encode("ascii") + EOT if records else NAK)
                elif bytes([byte]) == ACK:
                    print("ACK", flush=True)
        conn.close()


if __name__ == "__main__":
    with open(sys.argv[2]) as f:
        serve(int(sys.argv[1]), [line.rstrip("\r\n") for line in f if line.strip()])
