#!/usr/bin/env bash
# Stand-ins for two hosts this machine lacks, both from Debian's packages:
# - a printer: CUPS with the cups-pdf printer "PDF" as the default, so every print job leaves a
#   PDF in $DOCKINGE2_PDF (default /tmp/dockinge2-pdf); the program is started with
#   LD_PRELOAD=/tmp/libgdipshim.so (built here from gdipshim.c) so that its text lands where it is drawn;
# - a mail server on 127.0.0.1:25 (aiosmtpd) that keeps each mail it receives as a file in the
#   Maildir $DOCKINGE2_MAIL (default /tmp/dockinge2-mail/new).
# Usage: stubs/hosts.sh   (idempotent; needs root, as the cradle stand-ins do)
set -eu
pdf=${DOCKINGE2_PDF:-/tmp/dockinge2-pdf}
mail=${DOCKINGE2_MAIL:-/tmp/dockinge2-mail}
mkdir -p "$pdf" "$mail/new" "$mail/cur" "$mail/tmp"
if ! pgrep -x cupsd >/dev/null; then
  sed -i "s|^Out .*|Out $pdf|; s|^#\?AnonDirName .*|AnonDirName $pdf|" /etc/cups/cups-pdf.conf
  /usr/sbin/cupsd
  for i in $(seq 50); do lpstat -r >/dev/null 2>&1 && break; sleep 0.2; done
fi
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
lpadmin -d PDF
cc -shared -fPIC -O2 -o /tmp/libgdipshim.so "$(dirname "$0")/gdipshim.c" -ldl
if ! (exec 3<>/dev/tcp/127.0.0.1/25) 2>/dev/null; then
  nohup /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox "$mail" >/tmp/dockinge2-smtp.log 2>&1 &
  for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/25) 2>/dev/null && break; sleep 0.2; done
fi
echo "printer PDF -> $pdf; mail server 127.0.0.1:25 -> $mail/new"
