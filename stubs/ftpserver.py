#!/usr/bin/python3
"""Stand-in for the update server's FTP site: serves FOLDER read-only to one user (pyftpdlib).

    /usr/bin/python3 ftpserver.py FOLDER USER PASSWORD [PORT]     (PORT defaults to 18021, 127.0.0.1)
"""
import sys

from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler
from pyftpdlib.servers import FTPServer

folder, user, password = sys.argv[1:4]
port = int(sys.argv[4]) if len(sys.argv) > 4 else 18021
authorizer = DummyAuthorizer()
authorizer.add_user(user, password, folder, perm="elr")
FTPHandler.authorizer = authorizer
FTPHandler.passive_ports = range(18030, 18050)
FTPServer(("127.0.0.1", port), FTPHandler).serve_forever()
