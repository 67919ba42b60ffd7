#!/usr/bin/env python3
"""Stand-in for the NIST Internet Time Service (daytime protocol, RFC 867, NIST's line format) on 127.0.0.1.

Usage: python3 daytime.py [port]   (default 1313; 0 picks a free port). Prints the port it listens on, then
answers each connection with this machine's UTC time as NIST sends it, "JJJJJ YY-MM-DD HH:MM:SS 00 0 0 0.0
UTC(NIST) *", and closes it. Point Tweaks2K2 at it with TWEAKS2K2_TIME_SERVER=127.0.0.1:<port>.
"""
import datetime, socket, sys

srv = socket.socket()
srv.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
srv.bind(("127.0.0.1", int(sys.argv[1]) if len(sys.argv) > 1 else 1313))
srv.listen(5)
print(srv.getsockname()[1], flush=True)
while True:
    conn, _ = srv.accept()
    now = datetime.datetime.now(datetime.timezone.utc)
    mjd = (now.date() - datetime.date(1858, 11, 17)).days
    conn.sendall(("\n%05d %s 00 0 0   0.0 UTC(NIST) * \n" % (mjd, now.strftime("%y-%m-%d %H:%M:%S"))).encode())
    conn.close()
