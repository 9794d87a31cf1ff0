#!/usr/bin/env python3
# Stand-in for the "WaPro" local WhatsApp gateway that FrmWaPro calls at My.Settings.WaProServerIP
# (default http://127.0.0.1:3000/). The README's start and test commands start it.
# Endpoints: GET state, GET qrcode, DELETE disconnect,
# GET checkPhoneNumber?phoneNumber=, POST {number}/sendtext, POST {number}/sendmedia.
# A phone "scans" the QR code by GET /scan?number=919876543210 (connects as that number).
# Registered numbers: numbers.txt beside this file. Each message taken: DIR/outbox/<timestamp>-<number>.json
# (media bytes beside it). Python 3 standard library only.
import argparse, base64, datetime, hashlib, json, os, re, secrets, struct, threading, zlib
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import urlsplit, parse_qs, unquote

HERE = os.path.dirname(os.path.abspath(__file__))
LOCK = threading.Lock()
STATE = {"connected": False, "user": None, "token": secrets.token_hex(16)}


def digits(s):
    """Normalise a phone number to digits with the country code (India, 91, when 10 digits are given)."""
    d = re.sub(r"\D", "", s or "")
    return "91" + d if len(d) == 10 else d


def registered():
    with open(os.path.join(HERE, "numbers.txt"), encoding="utf-8") as f:
        return {digits(l) for l in f if l.strip() and not l.lstrip().startswith("#")}


def png(token, scale=8, border=4, n=25):
    """A QR-like black/white PNG (8-bit greyscale) derived from the session token."""
    bits, seed = [], token.encode()
    while len(bits) < n * n:
        seed = hashlib.sha256(seed).digest()
        bits += [(b >> i) & 1 for b in seed for i in range(8)]
    grid = [[bits[r * n + c] for c in range(n)] for r in range(n)]
    for r0, c0 in ((0, 0), (0, n - 7), (n - 7, 0)):          # finder patterns
        for r in range(-1, 8):
            for c in range(-1, 8):
                if 0 <= r0 + r < n and 0 <= c0 + c < n:
                    ring = max(abs(r - 3), abs(c - 3))
                    grid[r0 + r][c0 + c] = 1 if ring in (0, 1, 3) else 0
    size = (n + 2 * border) * scale
    rows = []
    for y in range(size):
        m, line = y // scale - border, bytearray(b"\x00")       # filter type 0
        for x in range(size):
            k = x // scale - border
            line.append(0 if 0 <= m < n and 0 <= k < n and grid[m][k] else 255)
        rows.append(bytes(line))
    chunk = lambda t, d: struct.pack(">I", len(d)) + t + d + struct.pack(">I", zlib.crc32(t + d) & 0xFFFFFFFF)
    return (b"\x89PNG\r\n\x1a\n" + chunk(b"IHDR", struct.pack(">IIBBBBB", size, size, 8, 0, 0, 0, 0))
            + chunk(b"IDAT", zlib.compress(b"".join(rows), 9)) + chunk(b"IEND", b""))


def err(status, message):
    return {"StatusCode": status, "Error": {400: "Bad Request", 403: "Forbidden", 404: "Not Found"}[status],
            "Message": message}


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"
    server_version = "WaProStandIn/1.0"

    def log_message(self, fmt, *args):
        pass

    def reply(self, status, body, ctype="application/json; charset=utf-8"):
        if not isinstance(body, bytes):
            body = json.dumps(body).encode("utf-8")
        self.send_response(status)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)
        print(f"{datetime.datetime.now():%H:%M:%S} {self.command} {self.path} -> {status}", flush=True)

    def do_GET(self):
        self.route()

    def do_POST(self):
        self.route()

    def do_DELETE(self):
        self.route()

    def route(self):
        n = int(self.headers.get("Content-Length") or 0)
        raw = self.rfile.read(n) if n else b""
        u = urlsplit(self.path)
        path = unquote(u.path).strip("/")
        q = {k: v[0] for k, v in parse_qs(u.query).items()}
        low, m = path.lower(), self.command
        with LOCK:
            if low == "state" and m == "GET":
                c = STATE["connected"]
                return self.reply(200, {"Success": True, "Connected": c, "State": "CONNECTED" if c else "DISCONNECTED",
                                        "User": STATE["user"] if c else None, "Server": "WaPro stand-in",
                                        "UpdateAvailable": False})
            if low == "qrcode" and m == "GET":
                if STATE["connected"]:
                    return self.reply(404, {"Success": False, "Data": err(404, "Qrcode not available")})
                return self.reply(200, png(STATE["token"]), "image/png")
            if low == "disconnect" and m == "DELETE":
                if not STATE["connected"]:
                    return self.reply(400, {"Success": False, "Reason": "WaPro is not connected",
                                            "Data": err(400, "WaPro is not connected")})
                STATE.update(connected=False, user=None, token=secrets.token_hex(16))
                return self.reply(200, {"Success": True, "Reason": "Disconnected", "Data": None})
            if low == "scan" and m == "GET":
                num = digits(q["number"])
                STATE.update(connected=True, user=num)
                return self.reply(200, {"Success": True, "Connected": True, "User": num})
            if low == "checkphonenumber" and m == "GET":
                if not STATE["connected"]:
                    return self.reply(403, {"Success": False, "Data": err(403, "WaPro is not connected")})
                if digits(q.get("phoneNumber")) not in registered():
                    return self.reply(404, {"Success": False, "Data": err(404, "The number is not on whatsapp")})
                return self.reply(200, {"Success": True, "Data": {"StatusCode": 200, "Message": "The number is registered"}})
            mm = re.fullmatch(r"([^/]+)/(sendtext|sendmedia)", path, re.I)
            if mm and m == "POST":
                return self.send_msg(digits(mm.group(1)), mm.group(2).lower(), raw)
        self.reply(404, err(404, f"Cannot {m} /{path}"))

    def send_msg(self, num, kind, raw):
        if not STATE["connected"]:
            return self.reply(403, err(403, "WaPro is not connected"))
        if num not in registered():
            return self.reply(404, err(404, "The number is not on whatsapp"))
        body = json.loads(raw.decode("utf-8-sig"))
        media = base64.b64decode(body["base64data"]) if kind == "sendmedia" else None
        now = datetime.datetime.now()
        stem = os.path.join(OUTBOX, f"{now:%Y%m%d-%H%M%S-%f}-{num}")
        rec = {"Id": secrets.token_hex(10).upper(), "SenderPhoneNumber": STATE["user"], "To": num, "FromMe": True,
               "Timestamp": int(now.timestamp()), "Type": "text" if kind == "sendtext" else "media"}
        if media is None:
            rec.update(Body=body.get("text"), SendLinkPreview=body.get("sendLinkPreview"))
        else:
            name = re.sub(r"[^\w.\-]", "_", os.path.basename(str(body.get("filename") or "file"))) or "file"
            with open(f"{stem}-{name}", "wb") as f:
                f.write(media)
            rec.update(Body=body.get("caption"), MimeType=body.get("mimeType"), Filename=body.get("filename"),
                       Size=len(media), MediaFile=os.path.basename(f"{stem}-{name}"))
        with open(stem + ".json", "w", encoding="utf-8") as f:
            json.dump(rec, f, ensure_ascii=False, indent=1)
        data = {k: rec[k] for k in ("Id", "SenderPhoneNumber", "FromMe", "Timestamp", "Type", "Body")}
        self.reply(200, {"Success": True, "Data": data})


if __name__ == "__main__":
    ap = argparse.ArgumentParser(description="WaPro WhatsApp gateway stand-in")
    ap.add_argument("--port", type=int, default=3000)
    ap.add_argument("--data", default="/tmp/dorritra-stubs/wapro")
    a = ap.parse_args()
    OUTBOX = os.path.join(a.data, "outbox")
    os.makedirs(OUTBOX, exist_ok=True)
    srv = ThreadingHTTPServer(("127.0.0.1", a.port), Handler)
    srv.daemon_threads = True
    print(f"WaPro stand-in on http://127.0.0.1:{a.port}/ data {a.data} (not connected)", flush=True)
    try:
        srv.serve_forever()
    except KeyboardInterrupt:
        pass
