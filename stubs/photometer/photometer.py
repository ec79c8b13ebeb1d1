#!/usr/bin/env python3
"""Stand-in for a serial photometer (PF3, PF12+, PF12, D500) on the device end of a pty pair.

Start it through stubs/serial/start.sh, which appends the device end as the last argument:
  bash stubs/serial/start.sh PORT python3 stubs/photometer/photometer.py --model PF3 --memory mem.txt

It answers what clsRemoteControl sends, in the framing and field order clsRemoteControl parses
(STX = 0x02, ETX = 0x03; PF3/PF12+ commands come as STX text ETX, the PF12/D500 ones as single letters):
  identification   PF3/PF12+: BEL -> STX "PF3;maj;min;patch;0;0;serial;0;0;0;block;blockserial;0;0;wl1;wl2;wl3" ETX
                                  STX "PF12+;maj;min;patch;0;0;filter;0;0;serial" ETX
                   (fields the program does not read are 0; filler fields "0000" make the reply as long as
                   the program waits for, more than 69 characters)
                   PF12/D500: "i" -> "SSSSS version" (five-character serial number, a blank, the version)
  memory dump      the start character (PF3/PF12+: STX "X" ETX, else "X") -> the memory text file, read
                   anew each time, with CR LF line ends; PF3/PF12+ frame it as STX text ETX. PF12: "F" after.
  readings         PF3 "MEX" -> STX "MEX;1;r;wl1;2;r;wl2;3;r;wl3" ETX; PF12+ "MESS;f" -> STX "MESS;f;r" ETX.
                   r = round(BLANK * 10^-A) as five digits, A the next value of --absorbance (the last
                   one repeats): the program's absorbance log10(blank/sample) gives A back.
  PF3 methods      "PNT;n;name;major" opens method n, "WTN;n;language;name", "WTB;n;..." and
                   "WTP;n;..." fill it, "SNT;n" stores it; each is answered STX "CMD;n;status" ETX
                   (status 0 = done, 1 = refused). "GTN" -> STX "GTN;count;n1;n2..." ETX;
                   "GTD;n" -> STX "GTD;n;unit;active;locale;zero;time;noonetimezero;nocalc;following;menu"
                   ETX "WTP;n;led;min;max;2080;digits;E0;X4;X3;X2;X1;X0;Xln" ETX "WTN;n;0;name" ETX
                   (the values as sent); "DTN;n" deletes -> STX "DTN;n;status" ETX.
  PF12+ methods    "SUM;name;code;filter;min;max;X4;X3;X2;X1;X0;Xln;unit;form;digits" stores (or replaces)
                   the method of that code -> STX "SUM;code;status" ETX; "GUM" -> STX "GUM;count" then
                   CR and one record per method (its fields as sent), then CR LF ETX; "DUM;code" deletes
                   -> STX "DUM;code;status" ETX.
The methods it was sent are kept while it runs; --methods FILE gives it methods stored before (one
command a line as above without STX/ETX, e.g. "SUM;..." or "PNT;..." "WTN;..." "WTB;..." "WTP;..." "SNT;...",
run at start). Other commands get no answer. --log FILE appends each
command received as one line (control characters as <STX>, <ETX>, <BEL>, <CR>, <LF>).
"""
import argparse
import os
import sys
import tty

STX, ETX, BEL = b"\x02", b"\x03", b"\x07"
BLANK = 40000  # reading of the empty cell (absorbance 0)
MODELS = {"PF3": "PF3", "PF12+": "PF12P", "PF12P": "PF12P", "PF12": "PF12", "D500": "D500"}


def main():
    ap = argparse.ArgumentParser(description="Stand-in for a serial photometer (see the top of this file).")
    ap.add_argument("--model", required=True, choices=sorted(MODELS))
    ap.add_argument("--serial", help="serial number (PF12/D500: five characters, D500 starts with 5)")
    ap.add_argument("--version", help="software version (PF3/PF12+: major.minor.patch)")
    ap.add_argument("--memory", help="text file: the memory the dump sends")
    ap.add_argument("--absorbance", default="0", help="comma list: absorbance of each reading in turn")
    ap.add_argument("--block", type=int, default=1, help="PF3: block number (1 = A)")
    ap.add_argument("--block-serial", default="1", help="PF3: serial number of the block")
    ap.add_argument("--wavelengths", default="436,525,630", help="PF3: wavelengths of LED 1-3 (nm)")
    ap.add_argument("--filter", default="-1", help="PF12+: wavelength of the special filter, -1 none")
    ap.add_argument("--methods", help="file of method commands (one a line, no STX/ETX) run at start")
    ap.add_argument("--log", help="file to append the commands received to")
    ap.add_argument("port", help="device end of the pty pair")
    a = ap.parse_args()
    Photometer(a).run()


class Photometer:
    def __init__(self, a):
        self.a = a
        self.model = MODELS[a.model]
        self.serial = a.serial or {"PF3": "1234", "PF12P": "5678", "PF12": "12345", "D500": "50123"}[self.model]
        self.version = a.version or {"PF3": "2.1.3", "PF12P": "1.0.2"}.get(self.model, "V2.01")
        self.absorbances = [float(x) for x in a.absorbance.split(",")]
        self.pf3_methods, self.pf3_open = {}, {}
        self.pf12p_methods = {}  # code -> fields as sent, in the order they came
        self.fd = os.open(a.port, os.O_RDWR | os.O_NOCTTY)
        tty.setraw(self.fd)
        if a.methods:
            with open(a.methods, encoding="latin-1") as fh:
                for line in fh.read().splitlines():
                    if line.strip():
                        self.command(line)

    def run(self):
        print("ready", flush=True)
        buf = b""
        while True:
            buf += os.read(self.fd, 4096)
            buf = self.handle(buf)

    # ---- input ------------------------------------------------------------------------------
    def handle(self, buf):
        """Answers every complete command in buf; returns what is left of an incomplete one."""
        if self.model in ("PF12", "D500"):
            for c in buf.decode("latin-1"):
                self.log(c)
                if c == "i":
                    self.send((self.serial[:5].ljust(5) + " " + self.version).encode("latin-1"))
                elif c == "X":
                    self.send(self.memory())
            return b""
        while buf:
            if buf[:1] == BEL:
                self.log("\x07")
                self.send(self.identification())
                buf = buf[1:]
            elif buf[:1] == STX:
                end = buf.find(ETX)
                if end < 0:
                    return buf
                text = buf[1:end].decode("latin-1")
                self.log("\x02" + text + "\x03")
                reply = self.command(text)
                if reply is not None:
                    self.send(reply)
                buf = buf[end + 1:]
            else:
                buf = buf[1:]  # noise between frames
        return buf

    def command(self, text):
        f = text.rstrip("\r\n").split(";")
        cmd, pf3 = f[0], self.model == "PF3"
        if cmd == "X" and len(f) == 1:
            return self.memory()
        if cmd == "MEX" and pf3:
            wl = self.a.wavelengths.split(",")
            r = self.reading()
            return frame("MEX;" + ";".join("%d;%05d;%s" % (k + 1, r, wl[k]) for k in range(3)))
        if cmd == "MESS" and not pf3:
            return frame("MESS;%s;%05d" % (f[1], self.reading()))
        if pf3 and cmd in ("PNT", "WTN", "WTB", "WTP", "SNT", "GTN", "GTD", "DTN"):
            return self.pf3_command(cmd, f)
        if not pf3 and cmd in ("SUM", "GUM", "DUM"):
            return self.pf12p_command(cmd, f)
        return None

    # ---- PF3 methods ------------------------------------------------------------------------
    def pf3_command(self, cmd, f):
        n = f[1] if len(f) > 1 else ""
        ok = True
        if cmd == "PNT":
            self.pf3_open[n] = {"names": {"0": f[2]}, "major": f[3], "wtb": None, "wtp": None}
        elif cmd in ("WTN", "WTB", "WTP"):
            m = self.pf3_open.get(n)
            ok = m is not None
            if ok and cmd == "WTN":
                m["names"][f[2]] = f[3]
            elif ok:
                m[cmd.lower()] = f[2:]
        elif cmd == "SNT":
            m = self.pf3_open.get(n)
            ok = m is not None and m["wtb"] is not None and m["wtp"] is not None
            if ok:
                self.pf3_methods[n] = self.pf3_open.pop(n)
        elif cmd == "DTN":
            ok = self.pf3_methods.pop(n, None) is not None
        elif cmd == "GTN":
            nums = sorted(self.pf3_methods, key=int)
            return frame(";".join(["GTN", str(len(nums))] + nums))
        elif cmd == "GTD":
            m = self.pf3_methods.get(n)
            if m is None:
                return frame("GTD;%s;1" % n)
            b = m["wtb"]  # unit, active, locale, zero, time, revision, offset, noonetimezero, nocalc, following, menu
            rec0 = ["GTD", n] + b[0:5] + b[7:11]
            rec1 = ["WTP", n] + m["wtp"]
            rec2 = ["WTN", n, "0", m["names"]["0"]]
            return STX + ETX.join(";".join(r).encode("latin-1") for r in (rec0, rec1, rec2)) + ETX
        return frame("%s;%s;%d" % (cmd, n, 0 if ok else 1))

    # ---- PF12+ methods ----------------------------------------------------------------------
    def pf12p_command(self, cmd, f):
        if cmd == "SUM":
            fields = [x.strip("\r\n") for x in f[1:]]
            ok = len(fields) == 14
            if ok:
                self.pf12p_methods[fields[1]] = fields
            return frame("SUM;%s;%d" % (fields[1] if len(fields) > 1 else "", 0 if ok else 1))
        if cmd == "DUM":
            ok = self.pf12p_methods.pop(f[1], None) is not None
            return frame("DUM;%s;%d" % (f[1], 0 if ok else 1))
        recs = "".join("\r" + ";".join(r) for r in self.pf12p_methods.values())
        return STX + ("GUM;%d%s\r\n" % (len(self.pf12p_methods), recs)).encode("latin-1") + ETX

    # ---- answers ----------------------------------------------------------------------------
    def identification(self):
        v = (self.version.split(".") + ["0", "0", "0"])[:3]
        if self.model == "PF3":
            wl = self.a.wavelengths.split(",")
            fields = ["PF3"] + v + ["0", "0", self.serial, "0", "0", "0", str(self.a.block),
                                    self.a.block_serial, "0", "0"] + wl[:3]
        else:
            fields = ["PF12+"] + v + ["0", "0", self.a.filter, "0", "0", self.serial]
        while len(";".join(fields)) + 2 <= 70:
            fields.append("0000")
        return frame(";".join(fields))

    def memory(self):
        text = b""
        if self.a.memory:
            with open(self.a.memory, "rb") as fh:
                text = fh.read().replace(b"\r\n", b"\n").replace(b"\n", b"\r\n")
        return STX + text + ETX if self.model in ("PF3", "PF12P") else text

    def reading(self):
        a = self.absorbances.pop(0) if len(self.absorbances) > 1 else self.absorbances[0]
        return int(round(BLANK * 10 ** -a))

    def send(self, data):
        while data:
            data = data[os.write(self.fd, data):]

    def log(self, text):
        if self.a.log:
            for c, name in (("\x02", "<STX>"), ("\x03", "<ETX>"), ("\x07", "<BEL>"), ("\r", "<CR>"), ("\n", "<LF>")):
                text = text.replace(c, name)
            with open(self.a.log, "a", encoding="latin-1") as fh:
                fh.write(text + "\n")


def frame(text):
    return STX + text.encode("latin-1") + ETX


if __name__ == "__main__":
    try:
        main()
    except KeyboardInterrupt:
        sys.exit(0)
