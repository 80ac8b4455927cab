#!/usr/bin/env python3
"""Stand-in for an Ntrip caster (stubs/ntrip-caster), for 001_ContrGPS's mountpoint download.

Listens on 127.0.0.1 only. A request for the root path gets the sourcetable built from the
mountpoints given (STR lines in the standard layout, then ENDSOURCETABLE); when --user is given,
a request whose Basic credentials differ gets "HTTP/1.0 401 Unauthorized". Each request is logged
on stderr.

  caster.py --port 2101 [--user U --password P] [--mount NAME,ID,FORMAT,CARRIER,NAVSYS,NETWORK,SOLUTION ...]
"""
import argparse
import base64
import socket
import sys
import threading

DEFAULT_MOUNTS = ["NEAR_RTCM3,Nearest,RTCM 3.2,2,GPS+GLO,RTKNet,1",
                  "VRS_RTCM3,VRS,RTCM 3.2,2,GPS+GLO+GAL,RTKNet,1",
                  "MI01_RTCM3,Milano,RTCM 3.1,1,GPS,RTKNet,0"]


def sourcetable(mounts):
    lines = []
    for m in mounts:
        name, ident, fmt, carrier, nav, net, solution = m.split(",")
        # STR;mountpoint;identifier;format;format-details;carrier;nav-system;network;country;
        # latitude;longitude;nmea;solution;generator;compr-encryp;authentication;fee;bitrate;misc
        lines.append(";".join(["STR", name, ident, fmt, "1004(1),1012(1)", carrier, nav, net, "ITA",
                               "45.46", "9.19", "1", solution, "stand-in", "none", "B", "N", "9600", ""]))
    body = "\r\n".join(lines + ["ENDSOURCETABLE"]) + "\r\n"
    return ("SOURCETABLE 200 OK\r\nServer: NTRIP caster stand-in\r\nContent-Type: text/plain\r\n"
            "Content-Length: %d\r\n\r\n%s" % (len(body), body)).encode()


def serve(conn, args):
    with conn:
        conn.settimeout(10)
        req = b""
        while b"\r\n\r\n" not in req:
            part = conn.recv(4096)
            if not part:
                return
            req += part
        head = req.decode("ascii", "replace").split("\r\n")
        sys.stderr.write("request %r\n" % head)
        sys.stderr.flush()
        auth = [h.split(":", 1)[1].strip() for h in head if h.lower().startswith("authorization:")]
        want = "Basic " + base64.b64encode(("%s:%s" % (args.user, args.password)).encode()).decode()
        if args.user is not None and (not auth or auth[0] != want):
            conn.sendall(b"HTTP/1.0 401 Unauthorized\r\nWWW-Authenticate: Basic realm=\"/\"\r\n\r\n")
        elif head[0].split(" ")[1:2] == ["/"]:
            conn.sendall(sourcetable(args.mount or DEFAULT_MOUNTS))
        else:
            conn.sendall(b"HTTP/1.0 404 Not Found\r\n\r\n")


def main():
    p = argparse.ArgumentParser(description=__doc__.split("\n")[0])
    p.add_argument("--port", type=int, default=2101)
    p.add_argument("--user")
    p.add_argument("--password", default="")
    p.add_argument("--mount", action="append", help="NAME,ID,FORMAT,CARRIER,NAVSYS,NETWORK,SOLUTION")
    args = p.parse_args()
    srv = socket.socket()
    srv.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    srv.bind(("127.0.0.1", args.port))
    srv.listen(5)
    print("listening on 127.0.0.1:%d" % args.port, flush=True)
    while True:
        conn, _ = srv.accept()
        threading.Thread(target=serve, args=(conn, args), daemon=True).start()


if __name__ == "__main__":
    main()
