#!/usr/bin/env bash
# Starts the stand-ins in the background (SQL Server, the internet proxy, the WaPro gateway and
# the mail server), each once, and waits for their ports. With --fresh it first stops the ones it
# started (their ids are kept as $STUB_DATA/<name>.pid) and empties their data (the internet
# proxy's CA is kept). Data and logs: $STUB_DATA (default /tmp/dorritra-stubs).
set -u
here=$(cd "$(dirname "$0")" && pwd)
data=${STUB_DATA:-/tmp/dorritra-stubs}
if [ "${1:-}" = "--fresh" ]; then
  for f in "$data"/*.pid; do [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null; rm -f "$f"; done; sleep 1
  rm -rf "$data/sqlserver" "$data/wapro" "$data/smtp" "$data/internet/whatsapp"
fi
mkdir -p "$data/logs"
up() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
run() { # port name script args...
  local port=$1 name=$2; shift 2
  up "$port" && return 0
  nohup python3 -u "$here/$@" --data "$data/$name" >"$data/logs/$name.log" 2>&1 &
  echo $! >"$data/$name.pid"
}
run 1433 sqlserver sqlserver/sqlserver.py
run 3128 internet internet/proxy.py --port 3128
run 3000 wapro wapro/wapro.py --port 3000
run 2525 smtp smtp/smtp.py --port 2525
for port in 1433 3128 3000 2525; do
  for _ in $(seq 1 100); do up "$port" && break; sleep 0.2; done
  up "$port" || { echo "stand-in on port $port did not start; see $data/logs" >&2; exit 1; }
done
