#!/usr/bin/env bash
# Installs the Debian packages the build, the tests and the programs need (run as root), and
# starts the printer stand-in: CUPS with the PDF printer of cups-pdf as the default printer, so
# that the programs' printing lists it and the pages land as PDF in ~/PDF.
# (poppler-utils: the tests read the printed pages with pdftotext.)
set -euo pipefail
pkgs="mono-complete xvfb xauth postgresql odbc-postgresql unixodbc cups printer-driver-cups-pdf poppler-utils"
missing=$(for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || echo "$p"; done)
if [ -n "$missing" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing
fi
running() { lpstat -r 2>/dev/null | grep -qx "scheduler is running"; }
running || { mkdir -p /run/cups; cupsd; }
for i in $(seq 20); do running && break; sleep 0.5; done
lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
