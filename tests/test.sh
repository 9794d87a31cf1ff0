#!/usr/bin/env bash
# Installs what is missing, builds everything, starts the stand-ins afresh and runs all tests
# under Xvfb. Prints "N passed, N failed" and exits non-zero when a test fails. Runs one at a time
# on a machine, as they share the stand-ins; the tests start once Xvfb's socket is there; a run
# that hangs prints Mono's thread stacks.
set -e
[ -n "${DORRITRA_TESTS_LOCKED:-}" ] || DORRITRA_TESTS_LOCKED=1 exec flock -o /tmp/dorritra-tests.lock bash "$0" "$@"
cd "$(dirname "$0")/.."
bash install.sh
dotnet build tests/DorriTra.Tests.vbproj -nologo -v q
bash stubs/up.sh --fresh
. stubs/env.sh
out=tests/bin/Debug/net48
rm -f "$out"/DataBackup/*.bak "$out"/colset.json "$out"/EventLog.txt "$out"/results.xml "$out"/run.log
set +e
(cd "$out" && xvfb-run -a -s "-screen 0 1400x900x24" bash -c \
  'for _ in $(seq 100); do [ -S "/tmp/.X11-unix/X${DISPLAY#:}" ] && break; sleep 0.1; done; exec "$@"' _ timeout -s QUIT -k 30 900 mono xunit.console.exe DorriTra.Tests.dll -noappdomain -parallel none -xml results.xml "$@") 2>&1 | tee "$out/run.log"
rc=${PIPESTATUS[0]}
# After a hang, the threads that stand in the program's or the tests' code, with their top frames.
[ -f "$out/results.xml" ] || awk -v lib='^(System|Xunit|Mono|Microsoft|TestFramework|<unknown>|\\(wrapper)' '
  /^"/ { if (keep) printf "%s", t; t = $0 "\n"; keep = 0; n = 0; next }
  /^  at / { own = $2 !~ lib; keep = keep || own; if (n++ < 4 || own) t = t $0 "\n" }
  END { if (keep) printf "%s", t }' "$out/run.log" | cut -c1-160 | head -60
set -e
python3 - "$out/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
try:
    a = ET.parse(sys.argv[1]).getroot().find('assembly')
    print(f"{a.get('passed')} passed, {a.get('failed')} failed, {a.get('skipped')} skipped")
except Exception as e:
    print("no test results:", e)
PY
exit $rc
