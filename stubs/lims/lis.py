#!/usr/bin/env python3
"""Stand-in for a LIMS host (LIS) that takes the records clsSendToLIMS sends.

  lis.py OUT --tcp PORT           listens on 127.0.0.1:PORT (0: a free port), one connection after
                                  the other, and prints "ready PORT" once it listens.
  lis.py OUT [--answer] DEVICE    reads the device end of a serial line (a pty, see stubs/serial);
                                  prints "ready" once it has opened it. With --answer (a
                                  bidirectional LIS) it acknowledges every record with one space.
Every record is appended to OUT as it came, byte for byte. On the serial line a record is what
arrives until the line has been quiet for 0.2 s. Runs until killed.
"""
import argparse
import os
import select
import socket
import sys
import tty


def save(out, data):
    with open(out, "ab") as f:
        f.write(data)


def tcp(out, port):
    srv = socket.socket(socket.AF_INET, socket.SOCK_STREAM)
    srv.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    srv.bind(("127.0.0.1", port))
    srv.listen(1)
    print("ready", srv.getsockname()[1], flush=True)
    while True:
        conn, _ = srv.accept()
        with conn:
            while True:
                data = conn.recv(4096)
                if not data:
                    break
                save(out, data)


def serial(out, device, answer):
    fd = os.open(device, os.O_RDWR | os.O_NOCTTY)
    tty.setraw(fd)
    print("ready", flush=True)
    record = b""
    while True:
        readable, _, _ = select.select([fd], [], [], 0.2)
        if readable:
            record += os.read(fd, 4096)
            continue
        if record:
            save(out, record)
            record = b""
            if answer:
                os.write(fd, b" ")


def main():
    a = argparse.ArgumentParser(description=__doc__, formatter_class=argparse.RawDescriptionHelpFormatter)
    a.add_argument("out", help="file the records are appended to")
    a.add_argument("--tcp", type=int, help="TCP port on 127.0.0.1 (0: a free one)")
    a.add_argument("--answer", action="store_true", help="serial: answer each record with a space")
    a.add_argument("device", nargs="?", help="serial: device end of the line")
    p = a.parse_intermixed_args()
    if p.tcp is not None:
        tcp(p.out, p.tcp)
    elif p.device:
        serial(p.out, p.device, p.answer)
    else:
        a.error("give --tcp PORT or a serial DEVICE")


if __name__ == "__main__":
    sys.exit(main())
