#!/bin/sh
# The printer stand-in: starts CUPS if it is not running and adds a cups-pdf printer named PDF,
# which prints to PDF files in $HOME/PDF. Needs Debian's cups and printer-driver-cups-pdf, as root.
running() { lpstat -r 2>/dev/null | grep -q "is running"; }
running || cupsd
for i in 1 2 3 4 5 6 7 8 9 10; do running && break; sleep 1; done
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
