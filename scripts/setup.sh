#!/usr/bin/env bash
# Installs the Debian packages the build, the tests and the programs need (run as root).
set -euo pipefail
pkgs="mono-complete xvfb xauth postgresql odbc-postgresql unixodbc"
missing=$(for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$missing" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing
fi
