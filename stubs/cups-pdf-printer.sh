#!/bin/sh
# Stand-in printer: this machine has no printer, so printouts go to a CUPS PDF queue
# (Debian's cups + printer-driver-cups-pdf). A printed page lands as a PDF in ~/PDF of
# the user who prints (the passwd home; see /etc/cups/cups-pdf.conf, "Out").
# Idempotent: installs the packages when missing, installs cups-pdf-gs.sh as cups-pdf's
# Ghostscript, starts cupsd when it is not running and adds the queue "PDF" as the default
# printer when no printer is there. Needs root; without root it only checks for a printer.
set -e

PPD=/usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
GSWRAP=/usr/local/lib/cups-pdf-gs
CONF=/etc/cups/cups-pdf.conf

running() { lpstat -r 2>/dev/null | grep -qx "scheduler is running"; }

if [ "$(id -u)" != 0 ]; then
    running && lpstat -v 2>/dev/null | grep -q . && exit 0
    echo "no printer: run $0 as root" >&2
    exit 1
fi

if ! command -v cupsd >/dev/null 2>&1 || [ ! -f "$PPD" ]; then
    apt-get update -q && apt-get install -y -q cups printer-driver-cups-pdf >/dev/null
fi

install -m 755 "$(dirname "$0")/cups-pdf-gs.sh" "$GSWRAP"
grep -qx "GhostScript $GSWRAP" "$CONF" || echo "GhostScript $GSWRAP" >> "$CONF"

if ! running; then
    cupsd
    i=0
    until running; do
        i=$((i + 1)); [ $i -le 50 ] || { echo "cupsd did not start" >&2; exit 1; }
        sleep 0.2
    done
fi

if ! lpstat -v 2>/dev/null | grep -q .; then
    lpadmin -p PDF -E -v cups-pdf:/ -P "$PPD" 2>/dev/null
    lpadmin -d PDF
fi
