#!/usr/bin/env python3
"""Stand-in for a surveying instrument on a serial line (stubs/serial-line).

It sits on the instrument end of the socat pty pair that serial-line.sh starts and answers each
command the program writes to its SerialPort with values computed from a simulated state; nothing
is canned. One device class per kind of instrument, chosen by the first argument:

  tps   total station (002_ContrTPS): a station, an instrument height, an orientation and a list of
        target points; it is aimed at one target at a time and measures horizontal angle, zenith
        angle and slope distance to it, replying in the format of the model named by --model.
  file  an instrument's memory: its record key sends a given file, what it receives is stored.

Another kind (e.g. a GNSS receiver) is added by writing a Device subclass with its own add_args,
receive and, for a device that talks on its own, tick; and listing it in DEVICES.

SIGUSR1 is the operator pressing the instrument's record key (models that send without a command).
Every command and reply is logged on stderr.
"""
import argparse
import math
import os
import select
import signal
import sys
import time


class Device:
    """Byte stream to and from the program; replies may be scheduled after a delay."""

    def __init__(self, args):
        self.args = args
        self.outbox = []          # (time due, bytes, callback run once sent)
        self.inbuf = b""
        self.keypress = False

    def send(self, data, delay=0.0, sent=None):
        self.outbox.append((time.monotonic() + delay, data, sent))

    def cancel(self):
        self.outbox.clear()

    def receive(self, data):
        raise NotImplementedError

    def tick(self, now):
        pass

    def key(self):
        pass


def gon(rad):
    return (rad * 200.0 / math.pi) % 400.0


class TotalStation(Device):
    """Total station: the measurement to the current target, in each model's reply format."""

    @staticmethod
    def add_args(p):
        p.add_argument("--model", default="Geotronics serie 400/500/600",
                       help="instrument name as in the program's list")
        p.add_argument("--station", default="0,0,0", help="E,N,Z of the station")
        p.add_argument("--hi", type=float, default=1.5, help="instrument height (m)")
        p.add_argument("--orient", type=float, default=0.0,
                       help="azimuth (gon) of the horizontal circle's zero")
        p.add_argument("--target", action="append", default=[],
                       help="NAME,E,N,Z of a target point; repeat for several (aimed in turn)")
        p.add_argument("--hp", type=float, default=1.5, help="prism height (m)")
        p.add_argument("--delay", type=float, default=1.0,
                       help="seconds a distance measurement takes (a stop command cancels it)")
        p.add_argument("--hold", action="store_true",
                       help="stay on the same target after a reading (default: aim at the next)")

    def __init__(self, args):
        super().__init__(args)
        self.station = [float(v) for v in args.station.split(",")]
        self.targets = []
        for t in args.target:
            name, e, n, z = t.split(",")
            self.targets.append((name, float(e), float(n), float(z)))
        self.aim = 0
        self.distance_started = False

    # --- geometry -------------------------------------------------------------------------
    def observe(self):
        """(name, Hz gon, V zenith gon, slope distance m, horizontal distance m, height diff m)"""
        name, e, n, z = self.targets[self.aim % len(self.targets)]
        se, sn, sz = self.station
        de, dn = e - se, n - sn
        dh = (z + self.args.hp) - (sz + self.args.hi)
        hd = math.hypot(de, dn)
        hz = (gon(math.atan2(de, dn)) - self.args.orient) % 400.0
        v = gon(math.atan2(hd, dh))
        return name, hz, v, math.hypot(hd, dh), hd, dh

    def reading(self, distance, delay):
        """Schedules the model's reply for the current target; once sent, aims at the next one."""
        if not self.targets:
            self.send(self.error(), 0.0)
            return
        self.send(self.format(self.observe(), distance), delay if distance else 0.05, self.next_target)

    def next_target(self):
        if not self.args.hold:
            self.aim += 1

    # --- protocol -------------------------------------------------------------------------
    def family(self):
        m = self.args.model
        if m.startswith(("Geotronics", "Trimble serie 5000", "Spectra")):
            return "geo"
        if m.startswith("Sokkia"):
            return "sokkia"
        if m.startswith(("Leica", "Geomax")):
            return "gsi"
        if m.startswith("Topcon GTS"):
            return "topcon"
        if m.startswith("Nikon DTM axx"):
            return "nikon"
        if m in ("Trimble serie 3000", "Trimble Sx"):
            return "trimble"
        sys.exit("instrument.py: model not simulated: " + m)

    def receive(self, data):
        self.inbuf += data
        fam = self.family()
        # Commands end in CR (Geotronics), CR LF, or ETX (Topcon); Sokkia's are one control byte.
        while True:
            cut = [i for i in (self.inbuf.find(b"\r"), self.inbuf.find(b"\x03")) if i >= 0]
            if fam == "sokkia":
                cut = [i for i in range(len(self.inbuf)) if self.inbuf[i] in (0, 17, 18)][:1]
            if not cut:
                return
            i = min(cut)
            cmd, self.inbuf = self.inbuf[:i + 1], self.inbuf[i + 1:]
            cmd = cmd.strip(b"\r\n")
            if cmd:
                self.command(fam, cmd)

    def command(self, fam, cmd):
        log("rx", cmd)
        d = self.args.delay
        if fam == "geo":
            if cmd.startswith(b"TG"):              # start a distance measurement
                self.distance_started = True
            elif cmd.startswith(b"RG"):            # read the current values
                self.reading(self.distance_started, d)
                self.distance_started = False
        elif fam == "sokkia":
            if cmd == b"\x11":
                self.reading(True, d)
            elif cmd == b"\x00":
                self.reading(False, 0)
            elif cmd == b"\x12":
                self.cancel()
        elif fam == "gsi":
            if cmd.startswith(b"GET/M/"):
                self.words = [w.decode() for w in cmd[6:].split(b"/")]
                self.reading("WI31" in self.words, d)
            elif cmd == b"c":
                self.cancel()
        elif fam == "topcon":
            if cmd == b"C067\x03":
                self.reading(True, d)
            elif cmd == b"<060\x03":
                self.reading(False, 0)
            # the program's acknowledgement (ACK 006 ETX) needs no answer
        elif fam == "trimble":
            if cmd in (b"FMS", b"FMW"):
                self.reading(cmd == b"FMS", d)

    def key(self):
        if self.family() == "nikon":
            self.reading(True, 0.05)

    def error(self):
        return {"sokkia": b"\x15", "nikon": b"\x01TC\x02"}.get(self.family(), b"E\r\n")

    def format(self, obs, distance):
        name, hz, v, sd, hd, dh = obs
        fam = self.family()
        if fam == "geo":
            lines = ["PN=%s" % name, "TH=%.3f" % self.args.hp, "HA=%.4f" % hz, "VA=%.4f" % v]
            if distance:
                lines.append("DI=%.3f" % sd)
            return "".join(l + "\r\n" for l in lines).encode()
        if fam == "sokkia":
            s = "%07d %07d %07d" % (round(sd * 1000) if distance else 0, round(v * 1e4), round(hz * 1e4))
            return (s + " %03d\r\n" % (sum(s.encode()) % 256)).encode()
        if fam == "gsi":
            # GSI words: word index, info, sign, data; GSI-16 (marked '*') for the Geomax model.
            wide = self.args.model.startswith("Geomax")
            val = {"WI21": round(hz * 1e5), "WI22": round(v * 1e5), "WI31": round(sd * 1000)}
            words = []
            for w in self.words:
                data = "%016d" % val[w] if wide else "%08d" % val[w]
                words.append("%s%s+%s" % (w[2:], "..00" if w == "WI31" else ".324", data))
            return (("*" if wide else "") + " ".join(words) + " \r\n").encode()
        if fam == "topcon":
            if distance:
                body = "?%+09dm%07d%08dg%+09dh%+09d" % (round(sd * 1000), round(v * 1e4), round(hz * 1e4),
                                                       round(hd * 1000), round(dh * 1000))
                return (body + "%04d\x03" % (sum(body.encode()) % 10000)).encode()
            body = "<%07d%08dg" % (round(v * 1e4), round(hz * 1e4))
            body += "0" * (27 - len(body))
            return (body + "%03d\x03" % (sum(body.encode()) % 1000)).encode()
        if fam == "nikon":
            return ("PT:%s SD:%08d HA:%08d VA:%08d HT:%.3f\r\n" % (
                name, round(sd * 1e4), round(hz * 1e5), round(v * 1e5), self.args.hp)).encode()
        if fam == "trimble":
            return ("%s|PN %s|HT %.3f m|SD %.3f m|Hz %.4f gon|V1 %.4f gon\r\n" % (
                "FMS" if distance else "FMW", name, self.args.hp, sd if distance else 0, hz, v)).encode()


class FileDevice(Device):
    """Instrument memory download/upload: the record key sends the file given (the instrument's stored
    job, as in a "send" menu); what the program sends to it is appended to --store."""

    @staticmethod
    def add_args(p):
        p.add_argument("--send", help="file the instrument sends when its record key is pressed")
        p.add_argument("--store", help="file that collects what the program sends to the instrument")

    def receive(self, data):
        log("rx", data)
        if self.args.store:
            with open(self.args.store, "ab") as f:
                f.write(data)

    def key(self):
        with open(self.args.send, "rb") as f:
            self.send(f.read())


DEVICES = {"tps": TotalStation, "file": FileDevice}


def log(what, data):
    sys.stderr.write("%s %s %r\n" % (time.strftime("%H:%M:%S"), what, data))
    sys.stderr.flush()


def main():
    p = argparse.ArgumentParser(description=__doc__.split("\n")[0])
    p.add_argument("dev", help="instrument end of the pty pair")
    sub = p.add_subparsers(dest="kind", required=True)
    for name, cls in DEVICES.items():
        cls.add_args(sub.add_parser(name))
    args = p.parse_args()
    dev = DEVICES[args.kind](args)
    fd = os.open(args.dev, os.O_RDWR | os.O_NOCTTY)
    signal.signal(signal.SIGUSR1, lambda *a: setattr(dev, "keypress", True))
    signal.signal(signal.SIGTERM, lambda *a: sys.exit(0))
    while True:
        try:
            r, _, _ = select.select([fd], [], [], 0.02)
        except InterruptedError:
            r = []
        if dev.keypress:
            dev.keypress = False
            dev.key()
        if r:
            dev.receive(os.read(fd, 4096))
        now = time.monotonic()
        dev.tick(now)
        due = [o for o in dev.outbox if o[0] <= now]
        for o in due:
            dev.outbox.remove(o)
            log("tx", o[1])
            os.write(fd, o[1])
            if o[2]:
                o[2]()


if __name__ == "__main__":
    main()
