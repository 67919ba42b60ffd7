#!/usr/bin/env python3
"""Stand-in for the ExpenseReportWizard web service (ExpenseRecorder.asmx, SOAP 1.1) and for the host the
Expense Recorder probes for a connection. The program reaches it as its HTTP proxy (http_proxy=http://127.0.0.1:PORT),
so requests come in proxy form with the program's fixed URLs.
Users, passwords and each user's settings XML: users.xml beside this file. Submitted items are stored as
<store>/<user>-<n>.xml. Usage: python3 expense_service.py [port [store-dir]] (default 8080, ./submissions)."""
import os, sys, xml.etree.ElementTree as ET
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit
from xml.sax.saxutils import escape

NS = "http://tempuri.org//ExpenseReportWizard"
PROBE_HOST = "www.sample-host.example"
SERVICE = ("www.expense-service.example", "dev-server.example")
USERS = ET.parse(os.path.join(os.path.dirname(os.path.abspath(__file__)), "users.xml")).getroot()
STORE = "submissions"

def user(name, password):
    u = USERS.find("User[@name='%s']" % name.replace("'", "")) if name else None
    return u if u is not None and u.get("password") == password else None

def get_settings(args):
    u = user(args.get("Username"), args.get("Password") or "")
    if u is None:
        return "ERROR: Invalid user name or password."
    return ET.tostring(u.find("ExpenseReportWizardSettings"), encoding="unicode")

def submit_data(args):
    name = args.get("Username")
    try:
        items = ET.fromstring(args.get("OfflineXMLData") or "").findall(".//{*}ExpenseItem")
        count = len(list(items))
    except ET.ParseError:
        return -1
    if user(name, args.get("Password") or "") is None:
        return -1
    os.makedirs(STORE, exist_ok=True)
    n = len([f for f in os.listdir(STORE) if f.startswith(name + "-")]) + 1
    with open(os.path.join(STORE, "%s-%d.xml" % (name, n)), "w", encoding="utf-8") as f:
        f.write(args["OfflineXMLData"])
    return count

class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def reply(self, status, ctype, body):
        data = body.encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def do_GET(self):
        if urlsplit(self.path).hostname == PROBE_HOST:
            self.reply(200, "text/html", "<html><body>OK</body></html>")
        else:
            self.reply(404, "text/plain", "not found")

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0)))
        if urlsplit(self.path).hostname not in SERVICE:
            return self.reply(404, "text/plain", "not found")
        try:
            call = ET.fromstring(body).find("{http://schemas.xmlsoap.org/soap/envelope/}Body")[0]
        except (ET.ParseError, TypeError, IndexError):
            return self.reply(400, "text/plain", "bad request")
        method = call.tag.replace("{%s}" % NS, "")
        args = {c.tag.replace("{%s}" % NS, ""): c.text for c in call}
        if method == "GetSettings":
            result = escape(get_settings(args))
        elif method == "SubmitData":
            result = str(submit_data(args))
        else:
            return self.reply(500, "text/xml", '<soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">'
                              '<soap:Body><soap:Fault><faultcode>soap:Client</faultcode><faultstring>Unknown method'
                              '</faultstring></soap:Fault></soap:Body></soap:Envelope>')
        self.reply(200, "text/xml; charset=utf-8",
                   '<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/">'
                   '<soap:Body><%sResponse xmlns="%s"><%sResult>%s</%sResult></%sResponse></soap:Body></soap:Envelope>'
                   % (method, NS, method, result, method, method))

if __name__ == "__main__":
    port = int(sys.argv[1]) if len(sys.argv) > 1 else 8080
    if len(sys.argv) > 2:
        STORE = sys.argv[2]
    server = ThreadingHTTPServer(("127.0.0.1", port), Handler)
    print("expense service on 127.0.0.1:%d, storing submissions in %s" % (server.server_port, os.path.abspath(STORE)), flush=True)
    server.serve_forever()
