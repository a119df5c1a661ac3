# Test SMTP server: aiosmtpd with AUTH for one user, delivering into a Maildir; mails over 64 KiB are refused.
# Usage: smtpd.py PORT MAILDIR USER PASSWORD
import sys, time
from aiosmtpd.controller import Controller
from aiosmtpd.handlers import Mailbox
from aiosmtpd.smtp import AuthResult

port, maildir, user, password = int(sys.argv[1]), sys.argv[2], sys.argv[3], sys.argv[4]

def check(server, session, envelope, mechanism, data):
    ok = data.login.decode() == user and data.password.decode() == password
    return AuthResult(success=ok, handled=False)

controller = Controller(Mailbox(maildir), hostname="127.0.0.1", port=port,
                        authenticator=check, auth_require_tls=False, data_size_limit=65536)
controller.start()
while True:
    time.sleep(3600)
