#!/usr/bin/python3
"""STAND-IN for the mail server that the alarm and the window's Test button send to: a loopback
SMTP server built on Debian's aiosmtpd. It offers STARTTLS with a self-signed certificate for
localhost, which it makes and adds to Mono's trust store, takes AUTH for the one account named
on its command line and refuses any other, and saves each message as a file in FOLDER (a maildir
that it creates; FOLDER must not exist yet, or be a complete maildir).

Usage: /usr/bin/python3 stubs/smtpd.py PORT FOLDER USER PASSWORD
"""
import os
import ssl
import subprocess
import sys
import time

from aiosmtpd.controller import Controller
from aiosmtpd.handlers import Mailbox
from aiosmtpd.smtp import AuthResult

port, folder, user, password = sys.argv[1:5]

cert = "/tmp/CryptoHoneypot.smtpd.pem"
if not os.path.exists(cert):
    subprocess.run(["openssl", "req", "-x509", "-newkey", "rsa:2048", "-nodes", "-days", "3650",
                    "-subj", "/CN=localhost", "-addext", "subjectAltName=DNS:localhost",
                    "-keyout", cert, "-out", cert], check=True, capture_output=True)
subprocess.run(["cert-sync", "--user", cert], check=True, capture_output=True)

context = ssl.create_default_context(ssl.Purpose.CLIENT_AUTH)
context.load_cert_chain(cert)
# Mono's TLS handshake is refused at Debian's default security level.
context.set_ciphers("DEFAULT:@SECLEVEL=0")


def authenticate(server, session, envelope, mechanism, auth_data):
    return AuthResult(success=(auth_data.login.decode(), auth_data.password.decode()) == (user, password))


controller = Controller(Mailbox(folder), hostname="127.0.0.1", port=int(port),
                        tls_context=context, authenticator=authenticate)
controller.start()
print("SMTP stand-in listening on 127.0.0.1:" + port, flush=True)
while True:
    time.sleep(3600)
