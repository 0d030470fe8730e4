#!/usr/bin/env python3
"""Stand-in for the cloud web APIs that 005's routines 10, 13 and 14 call (PureCloud, VOIP NOW, Microsoft's
login and Graph); not those services. Run `stubs/cloud_api_setup.sh setup` first (certificate, hosts line, trust).

Usage: cloud_api_server.py CLIENT_ID SECRET USERS_JSON CALLS_JSON
Serves HTTPS on 127.0.0.1:443, the port of the URLs the code calls, for every name the setup points here.
- Client-credentials tokens: POST /oauth/token (PureCloud, Basic CLIENT_ID:SECRET), POST /oauth/token.php
  (VOIP NOW, on the PBX address) and POST /TENANT/oauth2/v2.0/token (Microsoft) give a new access_token for
  CLIENT_ID and SECRET, and 401 for any other.
- Every other call needs a live Bearer token (401 otherwise); DELETE /api/v2/tokens/me ends it.
- USERS_JSON, a list of user objects: /api/v2/users by pageSize and pageNumber ("entities":[] past the end);
  /beta/users two a page, each page but the last with an @odata.nextLink to the next.
- CALLS_JSON, an object of call lists: "conversations" (POST /api/v2/analytics/conversations/details/query:
  conversationStart within the posted interval, by paging; {"totalHits":N} past the end), "phoneCalls"
  (/uapi/phoneCalls/@me/@all/@history: published after startDate, as "entry" after "paging"), "getPstnCalls"
  and "getDirectRoutingCalls" (/beta/communications/callRecords/...(fromDateTime=..,toDateTime=..): startDateTime
  within the two, two a page by $skip, each page but the last with an @odata.nextLink to the next).
Prints "listening", then one line a request: METHOD PATH STATUS.
"""
import base64
import json
import re
import ssl
import sys
import uuid
from datetime import datetime
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlsplit

GRAPH = "https://graph.microsoft.com/beta/"
tokens = set()


def when(text):
    """A date or date-time of the data or of a query, without zone or fractions."""
    return datetime.fromisoformat(text[:19])


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def send(self, status, body=None):
        data = b"" if body is None else json.dumps(body, separators=(",", ":")).encode()
        self.send_response(status)
        self.send_header("Content-Type", "application/json")
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)
        print(self.command, urlsplit(self.path).path, status, flush=True)

    def log_message(self, *args):
        pass

    def new_token(self, client, secret, reply):
        if client != CLIENT_ID or secret != SECRET:
            return self.send(401, {"error": "invalid_client"})
        token = uuid.uuid4().hex
        tokens.add(token)
        self.send(200, reply(token))

    def handle_any(self):
        url = urlsplit(self.path)
        path, query = url.path, parse_qs(url.query)
        body = self.rfile.read(int(self.headers.get("Content-Length", 0))).decode()
        form = {k: v[0] for k, v in parse_qs(body).items()}
        auth = self.headers.get("Authorization", "")
        if path == "/oauth/token":
            client, _, secret = base64.b64decode(auth[6:]).decode().partition(":")
            return self.new_token(client, secret, lambda t: {"access_token": t, "token_type": "bearer", "expires_in": 86399})
        if path == "/oauth/token.php":
            return self.new_token(form.get("client_id"), form.get("client_secret"), lambda t: {"access_token": t, "expires_in": 3600, "token_type": "Bearer"})
        if path.endswith("/oauth2/v2.0/token"):
            return self.new_token(form.get("client_id"), form.get("client_secret"), lambda t: {"token_type": "Bearer", "expires_in": 3599, "ext_expires_in": 3599, "access_token": t})
        if auth[7:] not in tokens:
            return self.send(401, {"error": "invalid_token"})
        if path == "/api/v2/tokens/me" and self.command == "DELETE":
            tokens.discard(auth[7:])
            return self.send(204)
        if path == "/api/v2/users":
            size, number = int(query["pageSize"][0]), int(query["pageNumber"][0])
            return self.send(200, {"entities": USERS[(number - 1) * size:number * size], "pageSize": size, "pageNumber": number, "total": len(USERS)})
        if path == "/api/v2/analytics/conversations/details/query":
            posted = json.loads(body)
            start, end = map(when, posted["interval"].split("/"))
            found = [c for c in CALLS.get("conversations", []) if start <= when(c["conversationStart"]) <= end]
            size, number = posted["paging"]["pageSize"], posted["paging"]["pageNumber"]
            page = found[(number - 1) * size:number * size]
            return self.send(200, {"conversations": page, "totalHits": len(found)} if page else {"totalHits": len(found)})
        if path == "/uapi/phoneCalls/@me/@all/@history":
            after = when(query["startDate"][0])
            found = [c for c in CALLS.get("phoneCalls", []) if when(c["published"]) > after]
            return self.send(200, {"paging": {"startIndex": 0, "itemsPerPage": len(found), "totalResults": len(found)}, "entry": found})
        if path == "/beta/users":
            skip = int(query.get("$skiptoken", ["0"])[0])
            page = {"@odata.context": GRAPH + "$metadata#users"}
            if skip + 2 < len(USERS):
                page["@odata.nextLink"] = GRAPH + "users?$skiptoken=" + str(skip + 2)
            page["value"] = USERS[skip:skip + 2]
            return self.send(200, page)
        calls = re.fullmatch(r"/beta/communications/callRecords/(\w+)\(fromDateTime=([^,]+),toDateTime=([^)]+)\)", path)
        if calls:
            found = [c for c in CALLS.get(calls[1], []) if when(calls[2]) <= when(c["startDateTime"]) <= when(calls[3])]
            skip = int(query.get("$skip", ["0"])[0])
            page = {"@odata.context": GRAPH + "$metadata#Collection(callRecords)", "@odata.count": len(found), "value": found[skip:skip + 2]}
            if skip + 2 < len(found):
                page["@odata.nextLink"] = GRAPH + path[len("/beta/"):] + "?$skip=" + str(skip + 2)
            return self.send(200, page)
        self.send(404, {"error": "not found"})

    do_GET = do_POST = do_DELETE = handle_any


if __name__ == "__main__":
    CLIENT_ID, SECRET = sys.argv[1], sys.argv[2]
    with open(sys.argv[3]) as f:
        USERS = json.load(f)
    with open(sys.argv[4]) as f:
        CALLS = json.load(f)
    server = ThreadingHTTPServer(("127.0.0.1", 443), Handler)
    context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    context.load_cert_chain("/tmp/dranolia-cloud/server.pem")
    server.socket = context.wrap_socket(server.socket, server_side=True)
    print("listening", flush=True)
    server.serve_forever()
