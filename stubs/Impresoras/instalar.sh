#!/bin/sh
# Ticket printers for BioSign on CUPS (Debian's cups package), whose jobs end up in files:
#   instalar.sh <folder> <queue name>...   e.g. instalar.sh /var/spool/biosign SEWOO_LK-T20 Termica
# Each queue writes its jobs to <folder>/<queue name>.txt through the backend "archivo".
set -e
carpeta=$1; shift
install -m 700 "$(dirname "$0")/archivo" /usr/lib/cups/backend/archivo
mkdir -p "$carpeta"
pgrep -x cupsd >/dev/null || cupsd
for i in 1 2 3 4 5 6 7 8 9 10; do lpstat -r | grep -qx "scheduler is running" && break; sleep 1; done
for cola in "$@"; do
  lpadmin -p "$cola" -E -v "archivo:$carpeta/$cola.txt" -m raw 2>/dev/null
done
