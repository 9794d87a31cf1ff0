#!/usr/bin/env python3
# Stand-in for the mail server FrmSendMail sends through (System.Net.Mail.SmtpClient, settings SSL = False).
# The README's start and test commands start it.
# Plain SMTP on 127.0.0.1 (no TLS, no STARTTLS): EHLO, AUTH LOGIN (any credentials),
# MAIL FROM, RCPT TO, DATA (dot-unstuffing), QUIT. Each message taken is written to
# DIR/outbox/<timestamp>-<n>.eml, prefixed with Return-Path, X-Envelope-To and X-Auth-User headers.
# Python 3 standard library only.
import argparse, base64, datetime, itertools, os, socketserver, threading

COUNTER, LOCK = itertools.count(1), threading.Lock()


def log(peer, text):
    print(f"{datetime.datetime.now():%H:%M:%S} {peer} {text}", flush=True)


def b64(s):
    return base64.b64decode(s.strip()).decode("utf-8", "replace")


class Session(socketserver.StreamRequestHandler):
    timeout = 300

    def say(self, line):
        self.wfile.write(line.encode() + b"\r\n")
        self.wfile.flush()

    def line(self):
        raw = self.rfile.readline(1 << 20)
        if not raw:
            raise EOFError
        return raw.decode("utf-8", "replace").rstrip("\r\n")

    def handle(self):
        peer = "%s:%d" % self.client_address
        self.mail_from, self.rcpts, self.user = None, [], None
        self.say("220 localhost ESMTP DorriTra mail stand-in ready")
        try:
            while True:
                cmdline = self.line()
                verb, _, arg = cmdline.partition(" ")
                verb = verb.upper()
                log(peer, cmdline if verb != "AUTH" else "AUTH " + arg.split(" ")[0])
                if verb == "EHLO":
                    self.say("250-localhost greets " + arg)
                    self.say("250 AUTH LOGIN")
                elif verb == "AUTH":
                    self.auth(arg.split())
                elif verb == "MAIL":
                    self.mail_from, self.rcpts = arg[5:].strip().split(" ")[0].strip("<>"), []
                    self.say("250 2.1.0 Sender OK")
                elif verb == "RCPT":
                    self.rcpts.append(arg[3:].strip().split(" ")[0].strip("<>"))
                    self.say("250 2.1.5 Recipient OK")
                elif verb == "DATA":
                    self.say("354 End data with <CR><LF>.<CR><LF>")
                    self.data(peer)
                elif verb == "QUIT":
                    self.say("221 2.0.0 Bye")
                    return
        except (EOFError, ConnectionError, OSError):
            pass

    def auth(self, parts):
        """AUTH LOGIN [user]: the user name, then the password, each in base64."""
        self.user = b64(parts[1]) if len(parts) > 1 else (self.say("334 VXNlcm5hbWU6") or b64(self.line()))
        self.say("334 UGFzc3dvcmQ6")
        self.line()
        self.say("235 2.7.0 Authentication successful")

    def data(self, peer):
        body = bytearray()
        while True:
            raw = self.rfile.readline(1 << 20)
            if raw in (b".\r\n", b".\n"):
                break
            body += raw[1:] if raw.startswith(b".") else raw
        head = f"Return-Path: <{self.mail_from}>\r\nX-Envelope-To: {', '.join(self.rcpts)}\r\n"
        head += f"X-Auth-User: {self.user}\r\n" if self.user else ""
        with LOCK:
            name = f"{datetime.datetime.now():%Y%m%d-%H%M%S-%f}-{next(COUNTER)}.eml"
        with open(os.path.join(OUTBOX, name), "wb") as f:
            f.write(head.encode("utf-8") + bytes(body))
        log(peer, f"message {name} ({len(body)} bytes) from {self.mail_from} to {', '.join(self.rcpts)}")
        self.mail_from, self.rcpts = None, []
        self.say("250 2.0.0 OK: queued as " + name)


if __name__ == "__main__":
    ap = argparse.ArgumentParser(description="SMTP mail server stand-in")
    ap.add_argument("--port", type=int, default=2525)
    ap.add_argument("--data", default="/tmp/dorritra-stubs/smtp")
    a = ap.parse_args()
    OUTBOX = os.path.join(a.data, "outbox")
    os.makedirs(OUTBOX, exist_ok=True)
    socketserver.ThreadingTCPServer.allow_reuse_address = True
    srv = socketserver.ThreadingTCPServer(("127.0.0.1", a.port), Session)
    srv.daemon_threads = True
    print(f"SMTP stand-in on 127.0.0.1:{a.port} data {a.data}", flush=True)
    try:
        srv.serve_forever()
    except KeyboardInterrupt:
        pass
