#!/usr/bin/env python3
"""Stand-in for the web hosts SmartRss fetches from (www.feeds.example, www.milara.example,
www.ipodder.org, rpc.bloglines.com and the feeds and podcasts they name). The program reaches it
through http_proxy, so requests arrive in proxy form (GET http://host/path?query) and are answered
from www/<host>/<path>. Files ending in .mp3 that are not in www/ are made up (deterministic bytes
of the length in the name, e.g. ep1-120000.mp3). Range: bytes=N- is honoured (206), except under a
/whole/ folder, which stands for a server that always sends the whole file (200). rpc.bloglines.com
answers 401 with a Basic challenge until the user "smartrss" with password "demo" is given.
Usage: python3 server.py [PORT [ROOT]]  (PORT 0 picks a free one); prints the port on its first line.
With --until-stdin-closes (as the tests start it) it ends when its standard input closes."""
import base64, os, re, sys, threading, urllib.parse
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer

if "--until-stdin-closes" in sys.argv:
    sys.argv.remove("--until-stdin-closes")
    threading.Thread(target=lambda: (sys.stdin.read(), os._exit(0)), daemon=True).start()
ROOT = sys.argv[2] if len(sys.argv) > 2 else os.path.join(os.path.dirname(os.path.abspath(__file__)), "www")
LOGIN = "Basic " + base64.b64encode(b"smartrss:demo").decode()

class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.0"

    def do_GET(self):
        u = urllib.parse.urlsplit(self.path)
        host = (u.hostname or self.headers.get("Host", "").split(":")[0]).lower()
        path = urllib.parse.unquote(u.path)
        if host == "rpc.bloglines.com" and self.headers.get("Authorization") != LOGIN:
            self.send_response(401)
            self.send_header("WWW-Authenticate", 'Basic realm="Bloglines RPC"')
            self.send_header("Content-Length", "0")
            self.end_headers()
            return
        name = os.path.normpath(os.path.join(ROOT, host, path.lstrip("/")))
        if name.startswith(os.path.abspath(ROOT)) and os.path.isfile(name):
            data = open(name, "rb").read()
        else:
            m = re.search(r"-(\d+)\.mp3$", path)
            if not m:
                self.send_error(404)
                return
            data = bytes((i * 7) & 0xFF for i in range(int(m.group(1))))
        start = 0
        r = re.match(r"bytes=(\d+)-$", self.headers.get("Range", ""))
        if r and int(r.group(1)) < len(data) and "/whole/" not in path:
            start = int(r.group(1))
            self.send_response(206)
            self.send_header("Content-Range", "bytes %d-%d/%d" % (start, len(data) - 1, len(data)))
        else:
            self.send_response(200)
        ctype = "audio/mpeg" if name.endswith(".mp3") else "text/xml" if name.endswith((".xml", ".rdf", ".opml", "listsubs")) else "text/plain"
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(data) - start))
        self.end_headers()
        self.wfile.write(data[start:])

    def log_message(self, fmt, *args):
        sys.stderr.write("%s\n" % (fmt % args))

server = ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1]) if len(sys.argv) > 1 else 8046), Handler)
print(server.server_address[1], flush=True)
server.serve_forever()
