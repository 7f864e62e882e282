#!/usr/bin/env bash
# Stand-in for the ward's printer: CUPS with the cups-pdf queue "PDF" as the default printer.
# Each printed page lands as a PDF in /var/spool/cups-pdf (ANONYMOUS, or the user's folder).
pgrep -x cupsd >/dev/null || cupsd
for i in $(seq 20); do lpstat -r >/dev/null 2>&1 && break; sleep 0.5; done
lpstat -v PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd -E 2>/dev/null
lpadmin -d PDF
