#!/usr/bin/python3
"""SMTP server for NNMonitor's e-mail alerts on this machine: Debian's aiosmtpd (python3-aiosmtpd)
on 127.0.0.1, with AUTH over a plain connection (NNMonitor always logs in), keeping each message it
receives as a file in a Maildir (new/ holds one file a message).

    stubs/smtpd.py <port> <user> <password> <maildir>
"""
import sys
import threading

from aiosmtpd.controller import Controller
from aiosmtpd.handlers import Mailbox
from aiosmtpd.smtp import AuthResult, LoginPassword

port, user, password, maildir = sys.argv[1:5]


def authenticator(server, session, envelope, mechanism, auth_data):
    ok = (isinstance(auth_data, LoginPassword) and auth_data.login.decode() == user
          and auth_data.password.decode() == password)
    return AuthResult(success=ok)


controller = Controller(Mailbox(maildir), hostname="127.0.0.1", port=int(port),
                        authenticator=authenticator, auth_require_tls=False)
controller.start()
print("listening on 127.0.0.1:%s, mail to %s" % (port, maildir), flush=True)
try:
    threading.Event().wait()
except KeyboardInterrupt:
    pass
finally:
    controller.stop()
