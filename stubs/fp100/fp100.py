#!/usr/bin/env python3
"""Stand-in for the FP 100 pump on a serial line (the device end of a pty pair, see stubs/serial).

It answers the commands clsFP100 sends, from the values it holds and was sent:
  STX Y;a ETX            -> STX y;a ETX                  (identification)
  STX H;a ETX            -> STX h;PPP;RRR ETX            (pump time, rinse time, three digits)
  STX H;PPP;RRR ETX      -> stores both, STX h;PPP;RRR ETX
  binfo CR               -> 16 lines, each ended by CR (layout below, as clsFP100 reads it)
  sri N CR / srl N CR / pwm N CR -> stores request interval / request limit / pump speed, one line back
                         (not holding the command: clsFP100 drops a chunk holding it as its echo)
Usage: fp100.py [--sn SN] [--rinse 30] ... PORT (see --help; stubs/serial/start.sh appends PORT).
Prints "ready" once the port is open; runs until killed.
"""
import argparse
import os
import select
import time
import tty

STX, ETX, CR = "\x02", "\x03", "\r"


def main():
    a = argparse.ArgumentParser(description=__doc__, formatter_class=argparse.RawDescriptionHelpFormatter)
    a.add_argument("port", help="device end of the serial line (a pty)")
    a.add_argument("--software", default="1.00")
    a.add_argument("--sn", default="FP100-0001")
    a.add_argument("--app", default="APP 1")
    a.add_argument("--rev", default="REV A")
    a.add_argument("--pump-time", type=int, default=5, help="seconds")
    a.add_argument("--rinse", type=int, default=30, help="rinse time, seconds")
    a.add_argument("--speed", type=int, default=80, help="pump speed (pwm)")
    a.add_argument("--interval", type=int, default=10, help="request interval, seconds")
    a.add_argument("--limit", type=int, default=5, help="request limit")
    a.add_argument("--extern", type=int, default=12000, help="external supply, mV")
    a.add_argument("--intern", type=int, default=5000, help="internal supply, mV")
    a.add_argument("--voltage", type=int, default=11800, help="pump voltage, mV")
    a.add_argument("--run-minutes", type=int, default=0, help="device run time before this start")
    a.add_argument("--pump-minutes", type=int, default=0, help="pump run time")
    p = a.parse_args()
    started = time.time()

    def hours(minutes):
        return "%d:%02d h" % (minutes // 60, minutes % 60)

    def binfo():
        run = p.run_minutes + int((time.time() - started) // 60)
        lines = [
            "FP 100",
            "SW " + p.software,                     # version from position 3
            p.sn, p.app, p.rev,                     # whole lines
            "request interval : %d s" % p.interval,  # 19 characters before, 2 after the number
            "request limit : %d" % p.limit,         # 16 before
            "supply extern: %5d mV" % p.extern,     # 5 characters from position 15
            "supply intern: %5d mV" % p.intern,
            "pump voltage: %5d mV" % p.voltage,     # 5 characters from position 14
            "",
            "run time: " + hours(run),              # from position 10
            "pump run time: " + hours(p.pump_minutes),  # from position 14
            "pump pwm: %d" % p.speed,               # from position 10
            "pump time: %03d" % p.pump_time,
            "rinse time: %03d" % p.rinse,
        ]
        return "".join(line + CR for line in lines)

    def framed(cmd):
        f = cmd.split(";")
        if f == ["Y", "a"]:
            return STX + "y;a" + ETX
        if f[0] == "H" and len(f) == 3:
            p.pump_time, p.rinse = int(f[1]), int(f[2])
        if f[0] == "H" and len(f) in (2, 3):
            return STX + "h;%03d;%03d" % (p.pump_time, p.rinse) + ETX
        return ""

    def text(cmd):
        f = cmd.split()
        if f == ["binfo"]:
            return binfo()
        if len(f) == 2 and f[0] in ("sri", "srl", "pwm"):
            v = int(f[1])
            if f[0] == "sri":
                p.interval = v
                return "request interval %d%s" % (v, CR)
            if f[0] == "srl":
                p.limit = v
                return "request limit %d%s" % (v, CR)
            p.speed = v
            return "pump speed %d%s" % (v, CR)
        return ""

    fd = os.open(p.port, os.O_RDWR | os.O_NOCTTY)
    tty.setraw(fd)
    print("ready", flush=True)
    buf = ""
    while True:
        select.select([fd], [], [])
        buf += os.read(fd, 4096).decode("latin-1")
        while True:
            s, r = buf.find(STX), buf.find(CR)
            if s > -1 and (r == -1 or s < r):
                e = buf.find(ETX, s)
                if e == -1:
                    break
                reply, buf = framed(buf[s + 1:e]), buf[e + 1:]
            elif r > -1:
                reply, buf = text(buf[:r].strip()), buf[r + 1:]
            else:
                break
            if reply:
                os.write(fd, reply.encode("latin-1"))


if __name__ == "__main__":
    main()
