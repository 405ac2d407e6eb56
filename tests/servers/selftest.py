#!/usr/bin/env python3
"""Smoke test of the MailMgr test mail servers (run start.sh first; root, for clear.sh).

Checks POP3 (USER/PASS, APOP, LIST/RETR/DELE, UIDL, wrong passwords) and SMTP (no auth,
AUTH PLAIN/LOGIN/CRAM-MD5, wrong password), and that sent mail shows up in POP3 quickly.
Empties the mailboxes. Usage: python3 tests/servers/selftest.py
"""
import os, poplib, re, smtplib, subprocess, sys, time, uuid
from email.message import EmailMessage

HERE = os.path.dirname(os.path.abspath(__file__))
ENV = {}
for line in open(os.path.join(HERE, "account.env")):
    line = line.strip()
    if line and not line.startswith("#"):
        k, v = line.split("=", 1)
        ENV[k] = v
HOST, USER, PASS, ADDR = ENV["MAIL_HOST"], ENV["MAIL_USER"], ENV["MAIL_PASS"], ENV["MAIL_ADDR"]
POP3_PORT, SMTP_PORT = int(ENV["POP3_PORT"]), int(ENV["SMTP_PORT"])
failures = 0
checks = 0


def check(name, cond, detail=""):
    global failures, checks
    checks += 1
    print(("ok   " if cond else "FAIL ") + name + (f"  ({detail})" if detail and not cond else ""))
    failures += 0 if cond else 1


def pop(login="user", user=USER, password=PASS):
    p = poplib.POP3(HOST, POP3_PORT, timeout=10)
    if login == "apop":
        p.apop(user, password)
    else:
        p.user(user)
        p.pass_(password)
    return p


def refused(fn):
    t = time.time()
    try:
        fn()
        return False, "accepted"
    except (poplib.error_proto, smtplib.SMTPAuthenticationError) as e:
        return time.time() - t < 5, str(e)


def send(subject, auth=None, to=ADDR):
    msg = EmailMessage()
    msg["From"], msg["To"], msg["Subject"] = ADDR, to, subject
    msg.set_content("body of " + subject + "\n.leading dot line\n")
    with smtplib.SMTP(HOST, SMTP_PORT, timeout=10) as s:
        s.ehlo("client.mailmgr.test")
        if auth:
            s.user, s.password = USER, PASS
            code, resp = s.auth(auth, getattr(s, "auth_" + auth.lower().replace("-", "_")))
            check(f"SMTP AUTH {auth}", code == 235, resp)
        s.send_message(msg)


def wait_for(subject, seconds=5):
    end = time.time() + seconds
    while time.time() < end:
        p = pop()
        for i in range(1, len(p.list()[1]) + 1):
            if ("Subject: " + subject).encode() in p.retr(i)[1]:
                p.quit()
                return True
        p.quit()
        time.sleep(0.2)
    return False


subprocess.run(["bash", os.path.join(HERE, "clear.sh")], check=True, stdout=subprocess.DEVNULL)

# --- POP3 -----------------------------------------------------------------------------
p = poplib.POP3(HOST, POP3_PORT, timeout=10)
welcome = p.getwelcome().decode()
check("POP3 greeting has APOP <timestamp>", re.search(r"<[^<>@]+@[^<>]+>", welcome) is not None, welcome)
p.quit()
p = pop()
check("POP3 USER/PASS, empty mailbox after clear", p.stat()[0] == 0, str(p.stat()))
p.quit()
p = pop(user=ADDR)
p.quit()
check("POP3 USER/PASS with full address as user name", True)
p = pop("apop")
p.quit()
check("POP3 APOP", True)
ok, why = refused(lambda: pop(password="wrong"))
check("POP3 wrong PASS refused quickly", ok, why)
ok, why = refused(lambda: pop("apop", password="wrong"))
check("POP3 wrong APOP refused quickly", ok, why)

# --- SMTP -----------------------------------------------------------------------------
with smtplib.SMTP(HOST, SMTP_PORT, timeout=10) as s:
    s.ehlo("client.mailmgr.test")
    mechs = set(s.esmtp_features.get("auth", "").upper().split())
    check("SMTP offers AUTH PLAIN LOGIN CRAM-MD5", {"PLAIN", "LOGIN", "CRAM-MD5"} <= mechs, str(mechs))
    check("SMTP offers no STARTTLS", not s.has_extn("starttls"))

tag = uuid.uuid4().hex[:8]
t0 = time.time()
send("noauth " + tag)
check("SMTP send without auth arrives in POP3", wait_for("noauth " + tag), "not within 5 s")
print(f"     (delivery took {time.time() - t0:.2f} s)")
for mech in ("PLAIN", "LOGIN", "CRAM-MD5"):
    send(f"{mech} {tag}", auth=mech)
    check(f"SMTP send after AUTH {mech} arrives", wait_for(f"{mech} {tag}"))
send("other " + tag, to="someone@example.com")
check("SMTP relay to another domain accepted (discarded)", True)


def bad_auth():
    with smtplib.SMTP(HOST, SMTP_PORT, timeout=10) as s:
        s.login(USER, "wrong")


ok, why = refused(bad_auth)
check("SMTP wrong AUTH password refused quickly", ok, why)
try:
    send("unknown " + tag, to="nobody@" + ENV["MAIL_DOMAIN"])
    check("SMTP unknown local user refused", False, "accepted")
except smtplib.SMTPRecipientsRefused:
    check("SMTP unknown local user refused", True)

# --- POP3 list/retr/uidl/dele -----------------------------------------------------------
p = pop()
n = len(p.list()[1])
uidls = p.uidl()[1]
check("POP3 LIST shows 4 messages", n == 4, str(n))
check("POP3 UIDL unique", len({u.split()[1] for u in uidls}) == n, str(uidls))
body = p.retr(1)[1]
check("POP3 RETR dot-unstuffed", b".leading dot line" in body)
p.dele(1)
p.quit()
p = pop()
check("POP3 DELE removed one", len(p.list()[1]) == n - 1)
p.quit()

subprocess.run(["bash", os.path.join(HERE, "clear.sh")], check=True, stdout=subprocess.DEVNULL)
p = pop()
check("clear.sh empties the mailbox", p.stat()[0] == 0)
p.quit()

print(f"mail servers: {failures} of {checks} checks FAILED" if failures else f"mail servers: all {checks} checks ok")
sys.exit(1 if failures else 0)
