#!/usr/bin/python3
"""Stand-in for the mail server that sends the registration token: accepts mail over SMTP with
STARTTLS (aiosmtpd) and keeps each message as a .eml file in FOLDER, where the user reads it.

    /usr/bin/python3 smtpserver.py FOLDER CERTFILE KEYFILE [PORT]    (PORT defaults to 18025, 127.0.0.1)
"""
import os
import ssl
import sys
import time
from datetime import datetime

from aiosmtpd.controller import Controller

folder, cert, key = sys.argv[1:4]
port = int(sys.argv[4]) if len(sys.argv) > 4 else 18025
os.makedirs(folder, exist_ok=True)


class KeepAsFile:
    async def handle_DATA(self, server, session, envelope):
        name = os.path.join(folder, "%s_%s.eml" % (datetime.now().strftime("%Y%m%d_%H%M%S_%f"), envelope.rcpt_tos[0]))
        with open(name, "wb") as f:
            f.write(envelope.original_content or envelope.content)
        return "250 Message accepted for delivery"


context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
context.minimum_version = ssl.TLSVersion.TLSv1
context.set_ciphers("DEFAULT:@SECLEVEL=0")
context.load_cert_chain(cert, key)
controller = Controller(KeepAsFile(), hostname="127.0.0.1", port=port, tls_context=context)
controller.start()
print("SMTP stand-in on 127.0.0.1:%d, mail kept in %s" % (port, folder), flush=True)
while True:
    time.sleep(3600)
