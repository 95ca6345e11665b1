#!/usr/bin/env bash
# The printer QuaveLin lists and prints to: CUPS with Debian's cups-pdf queue "PDF" (it writes each job as a
# PDF file under ~/PDF), made the default. Needs apt packages cups, cups-client, cups-bsd, printer-driver-cups-pdf.
set -eu
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
  /usr/sbin/cupsd
  for i in $(seq 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.2; done
fi
if ! lpstat -p PDF >/dev/null 2>&1; then
  lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
fi
lpadmin -d PDF
lpstat -d
