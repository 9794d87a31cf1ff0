#!/usr/bin/env bash
# Installs what the program needs on Debian (Mono, libgdiplus, Xvfb) when it is missing.
set -e
need=0
for c in mono mcs xvfb-run cert-sync openssl; do command -v "$c" >/dev/null || need=1; done
ls /usr/lib/libgdiplus.so* /usr/lib/*/libgdiplus.so* 2>/dev/null | grep -q . || need=1
if [ $need = 1 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete libgdiplus xvfb xauth openssl >/dev/null
fi
