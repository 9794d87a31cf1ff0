#!/usr/bin/env bash
# Builds and starts the program with the stand-ins it needs (under Xvfb when no display is set).
set -e
cd "$(dirname "$0")"
bash install.sh
dotnet build src/App.vbproj -nologo -v q
bash stubs/up.sh
. stubs/env.sh
cd src/bin/Debug/net48
if [ -n "${DISPLAY:-}" ]; then exec mono DorriTra.exe; else exec xvfb-run -a -s "-screen 0 1400x900x24" mono DorriTra.exe; fi
