#!/bin/bash
# Stand-in for the printer (a device): CUPS with Debian's cups-pdf queue "PDF" as the default
# printer. Installs and starts it when missing; prints the folder where each printed job lands
# as a PDF file.
set -e
if ! command -v cupsd >/dev/null || [ ! -e /usr/lib/cups/backend/cups-pdf ]; then
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q cups printer-driver-cups-pdf >/dev/null
fi
out=/var/spool/cups-pdf/jobs
mkdir -p "$out"; chmod 1777 "$out"
sed -i "s|^#\?Out .*|Out $out|" /etc/cups/cups-pdf.conf
lpstat -r 2>/dev/null | grep -q "is running" || { cupsd; sleep 2; }
if ! lpstat -v PDF >/dev/null 2>&1; then
  lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd -E
fi
lpadmin -d PDF
echo "$out"
