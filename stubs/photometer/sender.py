#!/usr/bin/env python3
"""Stand-in for a photometer that sends each measurement on its own (D500, PF12 and the other models
the program only listens to in Messen > Online messen), on the device end of a pty pair.

Start it through stubs/serial/start.sh, which appends the device end as the last argument:
  bash stubs/serial/start.sh PORT python3 stubs/photometer/sender.py --records records.txt

Each line appended to the records file is one measurement the user takes on the device: it is sent as
it is, ended with CR LF, as soon as the line is complete (lines already in the file at the start are sent
at once). The records file need not exist at the start. A record is the photometer's fields separated by
";" (Nummer;Name;Ort;Datum;Zeit;Zähler;Wert;Einheit;Bemerkung;Digits[;TYPE;STAT;A;NTU;Verdünnung;EST]),
written in Windows-1252. What the program sends to it is read and dropped.
"""
import argparse
import os
import select
import tty


def main():
    ap = argparse.ArgumentParser(description="Stand-in for a photometer that sends its measurements itself.")
    ap.add_argument("--records", required=True, help="text file; each line appended is sent as one record")
    ap.add_argument("port", help="device end of the pty pair")
    a = ap.parse_args()
    fd = os.open(a.port, os.O_RDWR | os.O_NOCTTY)
    tty.setraw(fd)
    print("ready", flush=True)
    sent = 0  # bytes of the records file sent so far
    while True:
        if select.select([fd], [], [], 0.1)[0]:
            os.read(fd, 4096)
        if not os.path.exists(a.records):
            continue
        with open(a.records, "rb") as fh:
            fh.seek(sent)
            new = fh.read()
        end = new.rfind(b"\n") + 1  # only complete lines
        for line in new[:end].splitlines():
            if line.strip():
                data = line.rstrip(b"\r") + b"\r\n"
                while data:
                    data = data[os.write(fd, data):]
        sent += end


if __name__ == "__main__":
    try:
        main()
    except KeyboardInterrupt:
        pass
