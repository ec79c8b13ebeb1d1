#!/usr/bin/env python3
"""Stand-in for the Lumi-10 luminometer (and a Linus) on the device end of a pty pair.

Start it through stubs/serial/start.sh, which appends the device end as the last argument:
  bash stubs/serial/start.sh PORT python3 stubs/lumi/lumi.py --memory stubs/lumi/memory.txt

clsRemoteControl.GetLinusMem sends the device nothing: it opens the port and collects whatever comes
until the user stops it (Abbrechen). The device sends its memory when its send key is pressed. Here
the key is pressed --delay seconds after the start (default 0: at once; the text waits in the line
until the program opens its port) and again each time the process gets SIGUSR1.
What it sends is the memory text file, read anew each time, each line ended by CR LF. A memory line
has the ten tab-separated fields cmdNeu.LumiTrennen reads:
  date, time, test (Biotox-... / ATP-...), limit 1, limit 2, measuring time, place, sample number
  (counts up by one within a series), value (inhibition in % or RLU), unit (Inhib / Stim / RLU).
Whatever the program sends is read and dropped.
"""
import argparse
import os
import select
import signal
import time
import tty


def main():
    ap = argparse.ArgumentParser(description="Stand-in for the Lumi-10 luminometer (see the top of this file).")
    ap.add_argument("--memory", required=True, help="text file: the memory the device sends")
    ap.add_argument("--delay", type=float, default=0.0, help="seconds until the send key is pressed first; -1: never")
    ap.add_argument("port", help="device end of the pty pair")
    a = ap.parse_args()

    fd = os.open(a.port, os.O_RDWR | os.O_NOCTTY)
    tty.setraw(fd)
    pressed = []
    wake_r, wake_w = os.pipe()  # a signal wakes the select below through this pipe
    os.set_blocking(wake_w, False)
    signal.set_wakeup_fd(wake_w)
    signal.signal(signal.SIGUSR1, lambda *_: pressed.append(True))
    print("ready", flush=True)
    key_at = time.monotonic() + a.delay if a.delay >= 0 else None

    while True:
        timeout = None if key_at is None else max(0.0, key_at - time.monotonic())
        readable, _, _ = select.select([fd, wake_r], [], [], timeout)
        if fd in readable:
            os.read(fd, 4096)
        if wake_r in readable:
            os.read(wake_r, 64)
        if key_at is not None and time.monotonic() >= key_at:
            key_at = None
            pressed.append(True)
        while pressed:
            pressed.pop()
            with open(a.memory, "rb") as fh:
                lines = fh.read().decode("latin-1").splitlines()
            os.write(fd, "".join(line + "\r\n" for line in lines).encode("latin-1"))


if __name__ == "__main__":
    main()
