#!/usr/bin/env python3
"""Plain stand-in for the billing server's session SOAP service (005's Session_Retail and
Session_Reseller proxies); not the billing server.

Usage: soap_session_server.py PORT LOGIN PASSWORD
Serves http://127.0.0.1:PORT/ : login gives a new session_id for LOGIN/PASSWORD and a SOAP fault
otherwise, ping answers the user_id (1) for a live session and a fault for any other, logout ends
the session (success 1, or 0 for an unknown one), reset_password is accepted (202) for LOGIN and a
fault for any other login. The reply's namespace is the one the request names.
"""
import re
import sys
import uuid
from http.server import BaseHTTPRequestHandler, HTTPServer

ENVELOPE = ('<?xml version="1.0" encoding="utf-8"?><soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/" '
            'xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xmlns:xsd="http://www.w3.org/2001/XMLSchema">'
            '<soap:Body>{}</soap:Body></soap:Envelope>')
sessions = {}


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def reply(self, status, body):
        data = ENVELOPE.format(body).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", "text/xml; charset=utf-8")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def fault(self, text):
        self.reply(500, "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>{}</faultstring></soap:Fault>".format(text))

    def do_POST(self):
        body = self.rfile.read(int(self.headers.get("Content-Length", 0))).decode("utf-8")
        action = self.headers.get("SOAPAction", "").strip('"')
        ns, _, method = action.partition("#")
        field = lambda name: (re.search("<{0}[^>]*>([^<]*)</{0}>".format(name), body) or [None, ""])[1]
        print(method, flush=True)
        if method == "login":
            if field("login") == LOGIN and field("password") == PASSWORD:
                sid = uuid.uuid4().hex
                sessions[sid] = 1
                self.reply(200, '<ns1:loginResponse xmlns:ns1="{}"><LoginResponse><session_id xsi:type="xsd:string">{}</session_id></LoginResponse></ns1:loginResponse>'.format(ns, sid))
            else:
                self.fault("Invalid login or password")
        elif method == "ping":
            if field("session_id") in sessions:
                self.reply(200, '<ns1:pingResponse xmlns:ns1="{}"><user_id xsi:type="xsd:int">{}</user_id></ns1:pingResponse>'.format(ns, sessions[field("session_id")]))
            else:
                self.fault("Session is not valid")
        elif method == "logout":
            ended = sessions.pop(field("session_id"), None) is not None
            self.reply(200, '<ns1:logoutResponse xmlns:ns1="{}"><success xsi:type="xsd:int">{}</success></ns1:logoutResponse>'.format(ns, 1 if ended else 0))
        elif method == "reset_password" and field("login") != LOGIN:
            self.fault("Unknown login")
        elif method == "reset_password":
            self.send_response(202)
            self.send_header("Content-Length", "0")
            self.end_headers()
        else:
            self.fault("Unknown method")


if __name__ == "__main__":
    port, LOGIN, PASSWORD = int(sys.argv[1]), sys.argv[2], sys.argv[3]
    server = HTTPServer(("127.0.0.1", port), Handler)
    print("listening", flush=True)
    server.serve_forever()
