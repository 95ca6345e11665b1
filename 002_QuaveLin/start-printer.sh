#!/usr/bin/env bash
# The printers QuaveLin lists and prints to: CUPS with Debian's cups-pdf queues "PDF" (it writes each job as a
# PDF file under ~/PDF), made the default, and "PDF2" (under ~/PDF2), a second printer for the colour pages of
# the black-and-white/colour split. Their driver makes the copies a job asks for (cupsManualCopies), as a printer
# does, so a job of N pages and C copies becomes one file of N*C pages. Needs apt packages cups, cups-client,
# cups-bsd, printer-driver-cups-pdf.
set -eu
if ! lpstat -r 2>/dev/null | grep -q "is running"; then
  /usr/sbin/cupsd
  for i in $(seq 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.2; done
fi
ppd=/etc/cups/cups-pdf-copies.ppd
sed 's/^\*ColorDevice:.*/&\n*cupsManualCopies: True/' /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd > "$ppd"
sed 's|^Out .*|Out ${HOME}/PDF2|' /etc/cups/cups-pdf.conf > /etc/cups/cups-pdf-PDF2.conf
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -P "$ppd" 2>/dev/null
lpstat -p PDF2 >/dev/null 2>&1 || lpadmin -p PDF2 -E -v cups-pdf:/PDF2 -P "$ppd" 2>/dev/null
grep -q cupsManualCopies /etc/cups/ppd/PDF.ppd || lpadmin -p PDF -P "$ppd" 2>/dev/null
cupsenable PDF PDF2
lpadmin -d PDF
lpoptions -d PDF >/dev/null
lpstat -d
