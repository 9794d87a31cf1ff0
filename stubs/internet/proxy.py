# Stand-in for the internet hosts the program names (www.google.com, timeapi.io, files.example,
# raw.githubusercontent.com, mapi.indiamart.com, mailcheck.p.rapidapi.com, api.whatsapp.com),
# used by the README's start and test commands. An HTTP proxy on 127.0.0.1 (default port 3128):
# plain "GET http://host/..." requests and "CONNECT host:443" tunnels, which it ends with TLS
# using a local CA (made with openssl in the data folder, trusted for the user by `cert-sync --user`).
# Every reply is computed from the request, the clock and the files beside this script.
# Usage: python3 stubs/internet/proxy.py [--port 3128] [--data /tmp/dorritra-stubs/internet]
import argparse, datetime, json, os, re, secrets, shutil, socket, socketserver, ssl, subprocess, sys, threading
from http.server import BaseHTTPRequestHandler
from urllib.parse import urlsplit, parse_qs
from zoneinfo import ZoneInfo, ZoneInfoNotFoundError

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
# Each handler takes (method, path, query dict, headers, body) and returns (status, content type, body).
def text(status, s, ctype="text/plain; charset=utf-8"):
    return status, ctype, s.encode("utf-8")


def as_json(obj, status=200):
    return status, "application/json; charset=utf-8", json.dumps(obj).encode("utf-8")


def q1(query, name, default=None):
    v = query.get(name)
    return v[0] if v else default


def google(method, path, query, headers, body):
    now = datetime.datetime.now().strftime("%Y-%m-%d %H:%M:%S")
    return text(200, "<!doctype html><html><head><title>Google</title></head><body><p>Search stand-in.</p>"
                     "<p>Path %s answered at %s.</p></body></html>" % (path, now), "text/html; charset=utf-8")


def timeapi(method, path, query, headers, body):
    if path.rstrip("/") != "/api/time/current/zone":
        return text(404, "Not Found")
    zone = q1(query, "timeZone", "")
    try:
        if not zone:
            raise ValueError
        tz = ZoneInfo(zone)
    except (ZoneInfoNotFoundError, ValueError, OSError):
        return text(400, '"Invalid Timezone"', "application/json; charset=utf-8")
    n = datetime.datetime.now(tz)
    return as_json({"year": n.year, "month": n.month, "day": n.day, "hour": n.hour, "minute": n.minute,
                    "seconds": n.second, "milliSeconds": n.microsecond // 1000,
                    "dateTime": n.strftime("%Y-%m-%dT%H:%M:%S.%f") + "0", "date": n.strftime("%m/%d/%Y"),
                    "time": n.strftime("%H:%M"), "timeZone": zone, "dayOfWeek": n.strftime("%A"),
                    "dstActive": bool(n.dst())})


def files_example(method, path, query, headers, body):
    if path == "/leads/AppVersion.txt":
        with open(VERSION_FILE, encoding="utf-8") as f:
            return text(200, f.read().strip())
    return text(404, "Not Found")  # /leads/license.json included: the licence server always refuses


def github_raw(method, path, query, headers, body):
    return text(404, "404: Not Found")  # licence files: always refused


def load_leads(now):
    """Leads of leads.json with QUERY_TIME computed from today, days_ago, hour and minute (never in the future)."""
    with open(LEADS_FILE, encoding="utf-8") as f:
        raw = json.load(f)
    out = []
    for lead in raw:
        if "QUERY_TIME" in lead and "days_ago" not in lead:
            t = datetime.datetime.strptime(lead["QUERY_TIME"], "%Y-%m-%d %H:%M:%S")
        else:
            day = now.date() - datetime.timedelta(days=int(lead.get("days_ago", 0)))
            t = datetime.datetime.combine(day, datetime.time(int(lead.get("hour", 0)), int(lead.get("minute", 0))))
            t = min(t, now.replace(microsecond=0))
        r = {k: str(lead.get(k, "")) for k in RESPONSE_FIELDS}
        r["QUERY_TIME"] = t.strftime("%Y-%m-%d %H:%M:%S")
        out.append((lead.get("key", ""), t, r))
    return out


def parse_api_time(s):
    s = re.sub(r"\s+", "", s or "")  # "01-Dec-2026 00:00:00", "01-Dec-2026+00:00:00" and "01-Dec-202600:00:00"
    return datetime.datetime.strptime(s, "%d-%b-%Y%H:%M:%S")


def indiamart(method, path, query, headers, body):
    if path.rstrip("/") != "/wservce/crm/crmListing/v2":
        return text(404, "Not Found")
    now = datetime.datetime.now()
    leads = load_leads(now)
    key = q1(query, "glusr_crm_key", "").strip()
    if not key or key not in {k for k, _, _ in leads}:
        return as_json({"CODE": 401, "STATUS": "FAILURE", "TOTAL_RECORDS": 0,
                        "MESSAGE": "It looks like you have entered an invalid key (glusr_crm_key). Please check the key and try again."})
    st, et = q1(query, "start_time"), q1(query, "end_time")
    try:
        start = parse_api_time(st) if st else now - datetime.timedelta(days=1)
        end = parse_api_time(et) if et else now
    except ValueError:
        return as_json({"CODE": 400, "STATUS": "FAILURE", "TOTAL_RECORDS": 0,
                        "MESSAGE": "Invalid start_time or end_time: use DD-Mon-YYYYHH:MM:SS, e.g. 01-Dec-202600:00:00."})
    if end < start:
        return as_json({"CODE": 400, "STATUS": "FAILURE", "TOTAL_RECORDS": 0,
                        "MESSAGE": "end_time is earlier than start_time."})
    found = [r for k, t, r in sorted(leads, key=lambda x: x[1]) if k == key and start <= t <= end]
    if not found:
        return as_json({"CODE": 204, "STATUS": "SUCCESS", "TOTAL_RECORDS": 0,
                        "MESSAGE": "There are no leads in the given time duration. Please try for a different duration."})
    return as_json({"CODE": 200, "STATUS": "SUCCESS", "MESSAGE": "", "TOTAL_RECORDS": len(found), "RESPONSE": found})


LABEL = re.compile(r"^[a-z0-9]([a-z0-9-]{0,61}[a-z0-9])?$")


def check_domain(x):
    d = x.strip().rsplit("@", 1)[-1].strip().lower().rstrip(".")
    if not d:
        return d, "No domain given"
    if len(d) > 253:
        return d, "Domain name is longer than 253 characters"
    if "." not in d:
        return d, "Domain name has no dot"
    labels = d.split(".")
    for lab in labels:
        if not LABEL.match(lab):
            return d, "Invalid label %r in domain name" % lab
    if not re.fullmatch(r"[a-z]{2,63}", labels[-1]):
        return d, "Top-level domain %r is not made of letters" % labels[-1]
    return d, ""


def mailcheck(method, path, query, headers, body):
    if path not in ("/", ""):
        return text(404, "Not Found")
    domain, why = check_domain(q1(query, "domain", q1(query, "email", "")))
    return as_json({"valid": not why, "block": bool(why), "disposable": False, "domain": domain,
                    "text": "Well-formed domain" if not why else "Malformed domain",
                    "reason": why or "Domain name is well-formed"})


def multipart(body, ctype):
    """Parts of a multipart/form-data body as (name, filename or None, bytes)."""
    m = re.search(r'boundary="?([^";]+)"?', ctype)
    if not m:
        return []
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


def whatsapp(method, path, query, headers, body):
    if path.rstrip("/") != "/send":
        return text(404, "Not Found")
    fields = {k: v[0] for k, v in query.items()}
    ctype = headers.get("Content-Type", "")
    parts = []
    if "multipart/form-data" in ctype:
        parts = multipart(body, ctype)
    elif "application/x-www-form-urlencoded" in ctype:
        fields.update({k: v[0] for k, v in parse_qs(body.decode("utf-8", "replace"), keep_blank_values=True).items()})
    out = os.path.join(DATA, "whatsapp")
    os.makedirs(out, exist_ok=True)
    stamp = datetime.datetime.now().strftime("%Y%m%d-%H%M%S-%f")
    files = []
    for i, (name, fname, data) in enumerate(parts):
        if fname is None:
            fields[name] = data.decode("utf-8", "replace")
            continue
        saved = "%s-%d-%s" % (stamp, i, re.sub(r"[^A-Za-z0-9._-]", "_", os.path.basename(fname)) or "file")
        with open(os.path.join(out, saved), "wb") as f:
            f.write(data)
        files.append({"field": name, "name": fname, "size": len(data), "saved": saved})
    record = {"time": datetime.datetime.now().isoformat(timespec="seconds"), "method": method,
              "phone": fields.get("phone", ""), "text": fields.get("text", ""), "fields": fields, "files": files}
    with open(os.path.join(out, stamp + ".json"), "w", encoding="utf-8") as f:
        json.dump(record, f, indent=2, ensure_ascii=False)
    return as_json({"status": "recorded", "record": stamp + ".json", "phone": record["phone"], "files": len(files)})


HOSTS = {"www.google.com": google, "google.com": google, "timeapi.io": timeapi, "www.timeapi.io": timeapi,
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
        if self.close_connection:
            self.send_header("Connection", "close")
        self.end_headers()
        if self.command != "HEAD":
            self.wfile.write(body)
        self.wfile.flush()
        self.log_line(url, status, len(body))

    def do_CONNECT(self):
        host, _, port = self.path.rpartition(":")
        host = host.strip("[]").lower()
        if self.tunnel or host not in HOSTS or port != "443":
            self.close_connection = True
            return self.reply(502, "text/plain", b"Bad Gateway: no stand-in for " + self.path.encode(), self.path)
        self.send_response(200, "Connection established")
        self.end_headers()
        self.wfile.flush()
        self.log_line(self.path, 200, 0)
        try:
            conn = context_for(host).wrap_socket(self.connection, server_side=True)
        except (ssl.SSLError, OSError) as e:
            print("TLS handshake with %s failed: %s" % (host, e), flush=True)
            self.close_connection = True
            return
        self.connection, self.tunnel = conn, host
        self.rfile = conn.makefile("rb", -1)
        self.wfile = conn.makefile("wb", 0)
        self.close_connection = False  # go on reading requests inside the tunnel

    def read_body(self):
        if "chunked" in self.headers.get("Transfer-Encoding", "").lower():
            data = b""
            while True:
                size = int(self.rfile.readline().split(b";")[0].strip() or b"0", 16)
                if size == 0:
                    while self.rfile.readline() not in (b"\r\n", b"\n", b""):
                        pass  # trailers
                    return data
                data += self.rfile.read(size)
                self.rfile.readline()
        n = int(self.headers.get("Content-Length") or 0)
        return self.rfile.read(n) if n else b""

    def handle_any(self):
        if self.headers.get("Expect", "").lower() == "100-continue":
            self.wfile.write(b"HTTP/1.1 100 Continue\r\n\r\n"); self.wfile.flush()
        body = self.read_body()
        if self.tunnel:
            scheme, host, target = "https", self.tunnel, self.path
        else:
            u = urlsplit(self.path)
            scheme, host = u.scheme or "http", (u.hostname or self.headers.get("Host", "").split(":")[0]).lower()
            target = (u.path or "/") + ("?" + u.query if u.query else "")
        u = urlsplit(target)
        url = "%s://%s%s" % (scheme, host, target)
        fn = HOSTS.get(host)
        if fn is None:
            return self.reply(502, "text/plain", ("Bad Gateway: no stand-in for host %r" % host).encode(), url)
        try:
            status, ctype, out = fn(self.command, u.path or "/", parse_qs(u.query, keep_blank_values=True), self.headers, body)
        except Exception as e:  # a stand-in fault shows as 500, and the proxy goes on
            status, ctype, out = 500, "text/plain", ("stand-in error: %r" % e).encode()
        self.reply(status, ctype, out, url)

    def finish(self):
        try:
            super().finish()
        finally:
            if self.tunnel:
                self.connection.close()

    do_GET = do_POST = do_HEAD = do_PUT = do_DELETE = do_PATCH = do_OPTIONS = handle_any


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
