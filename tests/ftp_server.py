#!/usr/bin/python3
"""Starts Debian's pyftpdlib on 127.0.0.1 for the tests: ftp_server.py PORT ROOT USER PASSWORD [CERTFILE].
With CERTFILE the server takes explicit TLS (AUTH TLS) as 001's bulk server does."""
import sys
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler, TLS_FTPHandler
from pyftpdlib.servers import FTPServer

port, root, user, password = int(sys.argv[1]), sys.argv[2], sys.argv[3], sys.argv[4]
base = TLS_FTPHandler if len(sys.argv) > 5 else FTPHandler


class Handler(base):
    # Mono asks SIZE without TYPE I first; answer it as in binary mode.
    def ftp_SIZE(self, path):
        t, self._current_type = self._current_type, 'i'
        try:
            return super().ftp_SIZE(path)
        finally:
            self._current_type = t


if len(sys.argv) > 5:
    Handler.certfile = sys.argv[5]

    # Mono sends PROT without PBSZ first; take PBSZ 0 as given.
    def ftp_PROT(self, line):
        self._pbsz = True
        return TLS_FTPHandler.ftp_PROT(self, line)
    Handler.ftp_PROT = ftp_PROT
authorizer = DummyAuthorizer()
authorizer.add_user(user, password, root, perm="elradfmwMT")
Handler.authorizer = authorizer
Handler.passive_ports = range(60000 + (port % 10) * 100, 60100 + (port % 10) * 100)
FTPServer(("127.0.0.1", port), Handler).serve_forever()
