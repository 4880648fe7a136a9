"""Stand-in for the update server, which can't be had here: an FTP server on 127.0.0.1 (Debian's
python3-pyftpdlib) with the user and password the code sends.

Usage: /usr/bin/python3 ftpserver.py FOLDER [PORT]   (port 2121 by default)
"""
import sys

from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler, ThrottledDTPHandler
from pyftpdlib.servers import FTPServer


class Handler(FTPHandler):
    def ftp_SIZE(self, path):
        # Mono's FtpWebRequest asks for SIZE without switching to binary mode; answer it anyway.
        mode, self._current_type = self._current_type, "i"
        try:
            return super().ftp_SIZE(path)
        finally:
            self._current_type = mode


class Transfer(ThrottledDTPHandler):
    # Sends at most 1 MB a second, about as fast as an update server over the Internet.
    write_limit = 1024 * 1024


authorizer = DummyAuthorizer()
authorizer.add_user("<FTP_USERNAME>", "<FTP_PASSWORD>", sys.argv[1], perm="elradfmwMT")
Handler.authorizer = authorizer
Handler.dtp_handler = Transfer
FTPServer(("127.0.0.1", int(sys.argv[2]) if len(sys.argv) > 2 else 2121), Handler).serve_forever()
