# Stand-in for the internet hosts the program names (www.google.com, timeapi.io, files.example,
# raw.githubusercontent.com, mapi.indiamart.com, mailcheck.p.rapidapi.com, api.whatsapp.com),
# used by the README's start and test commands. An HTTP proxy on 127.0.0.1 (default port 3128):
# "CONNECT host:443" tunnels, which it ends with TLS using a local CA (made with openssl in the data folder, trusted for the user by `cert-sync --user`).
# Every reply is computed from the request, the clock and the files beside this script.
# Usage: python3 stubs/internet/proxy.py [--port 3128] [--data /tmp/dorritra-stubs/internet]
import argparse, datetime, json, os, re, secrets, shutil, socketserver, ssl, subprocess, threading
from http.server import BaseHTTPRequestHandler
from urllib.parse import urlsplit, parse_qs
from zoneinfo import ZoneInfo

HERE = os.path.dirname(os.path.abspath(__file__))
LEADS_FILE = os.path.join(HERE, "leads.json")
VERSION_FILE = os.path.join(HERE, "AppVersion.txt")
RESPONSE_FIELDS = ["UNIQUE_QUERY_ID", "QUERY_TYPE", "QUERY_TIME", "SENDER_NAME", "SENDER_MOBILE", "SENDER_EMAIL",
                   "SENDER_COMPANY", "SENDER_ADDRESS", "SENDER_CITY", "SENDER_STATE", "SENDER_COUNTRY_ISO",
                   "SENDER_MOBILE_ALT", "SENDER_EMAIL_ALT", "QUERY_PRODUCT_NAME", "QUERY_MESSAGE",
                   "CALL_DURATION", "RECEIVER_MOBILE"]
DATA = None  # data folder, set in main()


# ---------------------------------------------------------------- certificates
def openssl(*args):
    subprocess.run(["openssl", *args], check=True, stdout=subprocess.DEVNULL, stderr=subprocess.PIPE)


def make_ca():
    # Each CA gets its own name: Mono's store files a CA by its name's hash, so a CA made anew
    # under an old name would not replace the trusted one.
    key, pem = os.path.join(DATA, "ca.key"), os.path.join(DATA, "ca.pem")
    if not (os.path.exists(key) and os.path.exists(pem)):
        openssl("req", "-x509", "-newkey", "rsa:2048", "-nodes", "-sha256", "-days", "3650",
                "-keyout", key, "-out", pem, "-subj", "/O=DorriTra stand-ins/CN=DorriTra Stub Internet CA " + os.urandom(4).hex(),
                "-addext", "basicConstraints=critical,CA:TRUE",
                "-addext", "keyUsage=critical,keyCertSign,cRLSign")
        print("made CA", pem, flush=True)
    if shutil.which("cert-sync"):
        r = subprocess.run(["cert-sync", "--user", pem], capture_output=True, text=True)
        print("cert-sync --user %s: exit %d" % (pem, r.returncode), flush=True)
    else:
        print("cert-sync not found: Mono will not trust", pem, flush=True)
    return key, pem


_cert_lock = threading.Lock()
_contexts = {}


def context_for(host):
    """TLS server context with a leaf certificate for host, signed by the CA (cached on disk)."""
    with _cert_lock:
        if host in _contexts:
            return _contexts[host]
        d = os.path.join(DATA, "certs")
        os.makedirs(d, exist_ok=True)
        key, crt = os.path.join(d, host + ".key"), os.path.join(d, host + ".pem")
        if not (os.path.exists(key) and os.path.exists(crt)) or os.path.getmtime(crt) < os.path.getmtime(CA[1]):
            csr, ext = os.path.join(d, host + ".csr"), os.path.join(d, host + ".ext")
            with open(ext, "w") as f:
                f.write("basicConstraints=CA:FALSE\nkeyUsage=critical,digitalSignature,keyEncipherment\n"
                        "extendedKeyUsage=serverAuth\nsubjectAltName=DNS:%s\n" % host)
            openssl("req", "-new", "-newkey", "rsa:2048", "-nodes", "-keyout", key, "-out", csr, "-subj", "/CN=" + host)
            openssl("x509", "-req", "-in", csr, "-CA", CA[1], "-CAkey", CA[0], "-set_serial", "0x" + secrets.token_hex(12),
                    "-days", "825", "-sha256", "-extfile", ext, "-out", crt)
            os.remove(csr); os.remove(ext)
        ctx = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
        ctx.minimum_version = ssl.TLSVersion.TLSv1_2
        ctx.load_cert_chain(crt, key)
        _contexts[host] = ctx
        return ctx


# ---------------------------------------------------------------- answers
# Each handler takes (path, query dict, headers, body) and returns (status, content type, body).
def text(status, s, ctype="text/plain; charset=utf-8"):
    return status, ctype, s.encode("utf-8")


def as_json(obj):
    return 200, "application/json; charset=utf-8", json.dumps(obj).encode("utf-8")


def q1(query, name):
    return query.get(name, [""])[0]


def google(path, query, headers, body):
    return text(200, "<!doctype html><html><head><title>Google</title></head><body><p>Search stand-in.</p></body></html>",
                "text/html; charset=utf-8")


def timeapi(path, query, headers, body):
    n = datetime.datetime.now(ZoneInfo(q1(query, "timeZone")))
    return as_json({"dateTime": n.strftime("%Y-%m-%dT%H:%M:%S.%f") + "0", "timeZone": q1(query, "timeZone")})


def files_example(path, query, headers, body):
    if path == "/leads/AppVersion.txt":
        with open(VERSION_FILE, encoding="utf-8") as f:
            return text(200, f.read().strip())
    return text(404, "Not Found")  # /leads/license.json included: the licence server always refuses


def github_raw(path, query, headers, body):
    return text(404, "404: Not Found")  # licence files: always refused


def load_leads(now):
    """Leads of leads.json with QUERY_TIME computed from today, days_ago, hour and minute (never in the future)."""
    with open(LEADS_FILE, encoding="utf-8") as f:
        raw = json.load(f)
    out = []
    for lead in raw:
        day = now.date() - datetime.timedelta(days=lead["days_ago"])
        t = min(datetime.datetime.combine(day, datetime.time(lead["hour"], lead["minute"])), now.replace(microsecond=0))
        r = {k: lead[k] for k in RESPONSE_FIELDS if k != "QUERY_TIME"}
        r["QUERY_TIME"] = t.strftime("%Y-%m-%d %H:%M:%S")
        out.append((lead["key"], t, r))
    return out


def parse_api_time(s):
    return datetime.datetime.strptime(s, "%d-%b-%Y%H:%M:%S")  # "01-Dec-202600:00:00"


def indiamart(path, query, headers, body):
    now = datetime.datetime.now()
    leads = load_leads(now)
    key = q1(query, "glusr_crm_key")
    if key not in {k for k, _, _ in leads}:
        return as_json({"CODE": 401, "STATUS": "FAILURE", "TOTAL_RECORDS": 0,
                        "MESSAGE": "It looks like you have entered an invalid key (glusr_crm_key). Please check the key and try again."})
    start, end = parse_api_time(q1(query, "start_time")), parse_api_time(q1(query, "end_time"))
    found = [r for k, t, r in sorted(leads, key=lambda x: x[1]) if k == key and start <= t <= end]
    if not found:
        return as_json({"CODE": 204, "STATUS": "SUCCESS", "TOTAL_RECORDS": 0,
                        "MESSAGE": "There are no leads in the given time duration. Please try for a different duration."})
    return as_json({"CODE": 200, "STATUS": "SUCCESS", "MESSAGE": "", "TOTAL_RECORDS": len(found), "RESPONSE": found})


LABEL = re.compile(r"^[a-z0-9]([a-z0-9-]{0,61}[a-z0-9])?$")


def mailcheck(path, query, headers, body):
    """The domain (the program sends the whole address) is valid when it has a dot and well-formed labels."""
    d = q1(query, "domain").rsplit("@", 1)[-1].strip().lower()
    why = "Domain name has no dot" if "." not in d else \
        "" if all(LABEL.match(lab) for lab in d.split(".")) else "Invalid label in domain name"
    return as_json({"valid": not why, "reason": why or "Domain name is well-formed"})


def multipart(body, ctype):
    """Parts of a multipart/form-data body as (name, filename or None, bytes)."""
    m = re.search(r'boundary="?([^";]+)"?', ctype)
    parts = []
    for chunk in body.split(b"--" + m.group(1).encode())[1:]:
        if chunk.startswith(b"--"):
            break
        head, _, data = chunk.lstrip(b"\r\n").partition(b"\r\n\r\n")
        if data.endswith(b"\r\n"):
            data = data[:-2]
        disp = next((l for l in head.decode("utf-8", "replace").split("\r\n")
                     if l.lower().startswith("content-disposition")), "")
        name = re.search(r';\s*name="?([^";]*)"?', disp)
        fname = re.search(r';\s*filename="?([^";]*)"?', disp)
        parts.append((name.group(1) if name else "", fname.group(1) if fname else None, data))
    return parts


def whatsapp(path, query, headers, body):
    fields = {k: v[0] for k, v in query.items()}
    parts = multipart(body, headers.get("Content-Type", ""))
    out = os.path.join(DATA, "whatsapp")
    os.makedirs(out, exist_ok=True)
    stamp = datetime.datetime.now().strftime("%Y%m%d-%H%M%S-%f")
    files = []
    for i, (name, fname, data) in enumerate(parts):
        saved = "%s-%d-%s" % (stamp, i, re.sub(r"[^A-Za-z0-9._-]", "_", os.path.basename(fname)) or "file")
        with open(os.path.join(out, saved), "wb") as f:
            f.write(data)
        files.append({"field": name, "name": fname, "size": len(data), "saved": saved})
    record = {"time": datetime.datetime.now().isoformat(timespec="seconds"),
              "phone": fields.get("phone", ""), "text": fields.get("text", ""), "fields": fields, "files": files}
    with open(os.path.join(out, stamp + ".json"), "w", encoding="utf-8") as f:
        json.dump(record, f, indent=2, ensure_ascii=False)
    return as_json({"status": "recorded", "record": stamp + ".json", "phone": record["phone"], "files": len(files)})


HOSTS = {"www.google.com": google, "timeapi.io": timeapi,
         "files.example": files_example, "raw.githubusercontent.com": github_raw, "mapi.indiamart.com": indiamart,
         "mailcheck.p.rapidapi.com": mailcheck, "api.whatsapp.com": whatsapp}


# ---------------------------------------------------------------- proxy
class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"
    server_version = "DorriTraStubInternet/1.0"
    tunnel = None  # host of the CONNECT tunnel this connection is in
    timeout = 300  # idle keep-alive connections are dropped after this many seconds

    def log_message(self, fmt, *args):
        pass

    def log_line(self, url, status, size):
        print("%s %s %s %s -> %d (%d bytes)" % (datetime.datetime.now().strftime("%H:%M:%S"), self.client_address[0],
                                                 self.command, url, status, size), flush=True)

    def reply(self, status, ctype, body, url):
        self.send_response(status)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)
        self.wfile.flush()
        self.log_line(url, status, len(body))

    def do_CONNECT(self):
        host, _, port = self.path.rpartition(":")
        host = host.strip("[]").lower()
        if host not in HOSTS:
            return self.send_error(502, "No stand-in for " + self.path)
        self.send_response(200, "Connection established")
        self.end_headers()
        self.wfile.flush()
        self.log_line(self.path, 200, 0)
        conn = context_for(host).wrap_socket(self.connection, server_side=True)
        self.connection, self.tunnel = conn, host
        self.rfile = conn.makefile("rb", -1)
        self.wfile = conn.makefile("wb", 0)
        self.close_connection = False  # go on reading requests inside the tunnel

    def handle_any(self):
        n = int(self.headers.get("Content-Length") or 0)
        body = self.rfile.read(n) if n else b""
        u = urlsplit(self.path)
        status, ctype, out = HOSTS[self.tunnel](u.path or "/", parse_qs(u.query, keep_blank_values=True), self.headers, body)
        self.reply(status, ctype, out, "https://%s%s" % (self.tunnel, self.path))

    def finish(self):
        try:
            super().finish()
        finally:
            if self.tunnel:
                self.connection.close()

    do_GET = do_POST = handle_any


class Server(socketserver.ThreadingTCPServer):
    daemon_threads = True
    allow_reuse_address = True


def main():
    global DATA, CA
    ap = argparse.ArgumentParser(description="Stand-in for the internet hosts DorriTra calls (HTTP proxy).")
    ap.add_argument("--port", type=int, default=3128)
    ap.add_argument("--data", default="/tmp/dorritra-stubs/internet")
    a = ap.parse_args()
    DATA = os.path.abspath(a.data)
    os.makedirs(DATA, exist_ok=True)
    CA = make_ca()
    srv = Server(("127.0.0.1", a.port), Handler)
    print("internet stand-in: proxy on 127.0.0.1:%d, data %s, hosts %s" % (a.port, DATA, ", ".join(sorted(HOSTS))), flush=True)
    try:
        srv.serve_forever()
    except KeyboardInterrupt:
        pass


if __name__ == "__main__":
    main()
