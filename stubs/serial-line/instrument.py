#!/usr/bin/env python3
"""Stand-in for a surveying instrument on a serial line (stubs/serial-line).

It sits on the instrument end of the socat pty pair that serial-line.sh starts and answers each
command the program writes to its SerialPort with values computed from a simulated state; nothing
is canned. One device class per kind of instrument, chosen by the first argument:

  tps   total station (002_ContrTPS): a station, an instrument height, an orientation and a list of
        target points; it is aimed at one target at a time and measures horizontal angle, zenith
        angle and slope distance to it, replying in the format of the model named by --model.
  file  an instrument's memory: its record key sends a given file, what it receives is stored.
  gnss  GNSS receiver (001_ContrGPS): answers the @GNSS GET/SET/LOG/UNLOGALL commands from its
        settings and streams NMEA computed from a given position with a small noise, on the serial
        line or, with --tcp, to clients of 127.0.0.1:PORT (the receiver's WiFi link).

Another kind (e.g. a GNSS receiver) is added by writing a Device subclass with its own add_args,
receive and, for a device that talks on its own, tick; and listing it in DEVICES.

SIGUSR1 is the operator pressing the instrument's record key (models that send without a command).
Every command and reply is logged on stderr.
"""
import argparse
import math
import random
import socket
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


def nmea(body, lead="$"):
    """Line with its checksum: XOR of the characters between the lead character and '*'."""
    ck = 0
    for c in body.encode():
        ck ^= c
    return ("%s%s*%02X\r\n" % (lead, body, ck)).encode()


class GnssReceiver(Device):
    """GNSS receiver: its settings, the NMEA messages the program asked for (LOG, or all of them at
    once for models that take no commands), and a position that wanders by --noise metres around
    --pos, so that the average of many epochs is the position given."""

    RATES = {"5HZ": 0.2, "1HZ": 1.0, "5S": 5.0}

    @staticmethod
    def add_args(p):
        p.add_argument("--model", default="Geomax Zenit 10/20", help="receiver type as in the program's list")
        p.add_argument("--pos", default="45.5,9.2,150.0", help="lat,lon (degrees) and ellipsoidal height (m)")
        p.add_argument("--noise", type=float, default=0.01, help="standard deviation of each coordinate (m)")
        p.add_argument("--geoid", type=float, default=47.3, help="geoid separation sent in GGA (m)")
        p.add_argument("--fix", type=int, default=4, help="GGA quality (4 = RTK fixed, 0 = no fix)")
        p.add_argument("--sats", type=int, default=9, help="GPS satellites in view (0 = no signal)")
        p.add_argument("--base", default="0125,45.49,9.19,140.0", help="base id,lat,lon,h of the corrections")
        p.add_argument("--serial", default="1234567")
        p.add_argument("--firmware", default="1.0")
        p.add_argument("--battery", default="80")
        p.add_argument("--tcp", type=int, help="stream NMEA to clients of 127.0.0.1:TCP instead of the serial line")

    def __init__(self, args):
        super().__init__(args)
        a = args
        self.lat, self.lon, self.h = (float(v) for v in a.pos.split(","))
        self.settings = {"DEVICE.INFO.SERIAL": a.serial, "DEVICE.INFO.FIRMWARE_VER": a.firmware,
                         "DEVICE.POWER_LEVEL": a.battery, "NETWORK.STATUS": "DISCONNECTED",
                         "GPS.GLONASS": "ENABLE"}
        commanded = a.model.startswith(("Geomax", "Obsato"))
        # message -> [period s, next due]; receivers that take no commands stream everything at once
        self.logs = {} if commanded else {m: [0.2, 0.0] for m in ("GGA", "GST", "GSA", "GSV")}
        self.hold = 0.0
        self.server = self.clients = None
        if a.tcp:
            self.server = socket.socket()
            self.server.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
            self.server.bind(("127.0.0.1", a.tcp))
            self.server.listen(4)
            self.server.setblocking(False)
            self.clients = []

    # --- commands -------------------------------------------------------------------------
    def receive(self, data):
        self.inbuf += data
        while b"\r\n" in self.inbuf:
            line, self.inbuf = self.inbuf.split(b"\r\n", 1)
            if line.strip():
                self.command(line.decode("ascii", "replace"))

    def command(self, cmd):
        log("rx", cmd)
        f = cmd.split(",")
        op, key = f[0].strip(), (f[1].strip() if len(f) > 1 else "")
        value = None
        if op == "GET" and key in self.settings:
            value = self.settings[key]
        elif op == "SET" and key:
            self.settings[key] = ",".join(f[2:]).strip()
            if key == "NETWORK.RECONNECT" and self.settings.get("NETWORK.MODE") == "NTRIP":
                self.settings["NETWORK.STATUS"] = "CONNECTED"
        elif op == "LOG" and len(f) == 4 and f[2] == "ONTIME" and f[3] in self.RATES:
            self.logs[key] = [self.RATES[f[3]], 0.0]
        elif op == "UNLOGALL" and len(f) == 1:
            self.logs.clear()
        else:
            self.reply(cmd + ",ERROR")
            return
        self.reply(cmd + ",OK" + ("" if value is None else "," + value))

    def reply(self, body):
        self.send(nmea("GNSS," + body, "@"), 0.02)
        self.hold = time.monotonic() + 0.2      # the answer goes out before the next messages

    # --- stream ---------------------------------------------------------------------------
    def position(self):
        """Current epoch: the given position plus noise, in degrees and metres."""
        n = self.args.noise
        dn, de, du = (random.gauss(0.0, n) for _ in range(3))
        lat = self.lat + math.degrees(dn / 6378137.0)
        lon = self.lon + math.degrees(de / (6378137.0 * math.cos(math.radians(self.lat))))
        return lat, lon, self.h + du

    @staticmethod
    def ddmm(deg, width):
        d = int(deg)
        return "%0*d%010.7f" % (width, d, (deg - d) * 60.0)

    def sentence(self, msg):
        a = self.args
        t = time.strftime("%H%M%S.00", time.gmtime())
        gps = list(range(2, 2 + 2 * a.sats, 2))[:12]
        glo = list(range(65, 65 + min(4, 12 - len(gps)))) if self.settings["GPS.GLONASS"] == "ENABLE" and a.sats else []
        if msg == "GGA":
            if not a.sats:
                return nmea("GPGGA,%s,,,,,0,00,,,M,,M,," % t)
            lat, lon, h = self.position()
            base = a.base.split(",")[0]
            return nmea("GPGGA,%s,%s,%s,%s,%s,%d,%02d,0.9,%.4f,M,%.4f,M,1.0,%s" % (
                t, self.ddmm(abs(lat), 2), "N" if lat >= 0 else "S", self.ddmm(abs(lon), 3),
                "E" if lon >= 0 else "W", a.fix, len(gps) + len(glo), h - a.geoid, a.geoid, base))
        if msg == "GST":
            s = a.noise
            return nmea("GPGST,%s,%.3f,%.3f,%.3f,0.0,%.3f,%.3f,%.3f" % (t, s, s, s, s, s, 1.5 * s))
        if msg == "GSA":
            ids = [str(i) for i in gps + glo] + [""] * (12 - len(gps) - len(glo))
            return nmea("GPGSA,A,%d,%s,1.8,0.9,1.5" % (3 if a.sats else 1, ",".join(ids)))
        if msg == "GSV":
            sv = gps + glo
            out = b""
            for k in range(0, max(len(sv), 1), 4):
                part = "".join(",%02d,%02d,%03d,%02d" % (i, 30 + i % 50, (i * 37) % 360, 40) for i in sv[k:k + 4])
                out += nmea("GPGSV,%d,%d,%02d%s" % ((len(sv) + 3) // 4 or 1, k // 4 + 1, len(sv), part))
            return out
        if msg == "GEREF":
            b = a.base.split(",")
            return nmea("GEREF,%s,%s,%s" % (b[1], b[2], b[3]))
        if msg == "GEVCV":
            v = a.noise ** 2
            return nmea("GEVCV,%.6f,0.000000,0.000000,0.000000,%.6f,0.000000,0.000000,0.000000,%.6f" % (v, v, 2.25 * v))
        return b""

    def tick(self, now):
        if self.server:
            try:
                c, _ = self.server.accept()
                c.setblocking(False)
                self.clients.append(c)
            except BlockingIOError:
                pass
        if now < self.hold:
            return
        for msg, due in sorted(self.logs.items()):
            if now >= due[1]:
                due[1] = now + due[0]
                line = self.sentence(msg)
                if line and self.clients is None:
                    self.send(line)
                for c in list(self.clients or []) if line else []:
                    try:
                        c.sendall(line)
                    except OSError:
                        self.clients.remove(c)
                        c.close()


DEVICES = {"tps": TotalStation, "file": FileDevice, "gnss": GnssReceiver}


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
