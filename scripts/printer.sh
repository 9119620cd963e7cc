#!/usr/bin/env bash
# Sets up the printer the program prints to here: Debian's cups with the cups-pdf virtual
# printer "PDF" as the default, so a printed report lands as a PDF under ~/PDF (cups-pdf's "Out"
# setting) of the user who printed. Run as root; sourced by scripts/setup.sh, which installs
# cups and printer-driver-cups-pdf.
set -euo pipefail

if ! lpstat -r 2>/dev/null | grep -qx "scheduler is running"; then
  service cups start >/dev/null 2>&1 || cupsd
  for _ in $(seq 50); do lpstat -r 2>/dev/null | grep -qx "scheduler is running" && break; sleep 0.2; done
fi

if ! lpstat -p PDF >/dev/null 2>&1; then
  lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd -o PageSize=A4
fi
lpadmin -d PDF
