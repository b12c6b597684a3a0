#!/bin/sh
# Ticket printers for BioSign on CUPS (Debian's cups package), whose jobs end up in files:
#   instalar.sh <folder> <queue name>...   e.g. instalar.sh /var/spool/biosign SEWOO_LK-T20 Termica
# Each queue writes its jobs to <folder>/<queue name>.txt through the backend "archivo".
set -e
carpeta=$1; shift
install -m 700 "$(dirname "$0")/archivo" /usr/lib/cups/backend/archivo
mkdir -p "$carpeta"
pgrep -x cupsd >/dev/null || { cupsd; sleep 2; }
for cola in "$@"; do
  lpadmin -p "$cola" -E -v "archivo:$carpeta/$cola.txt" -m raw 2>/dev/null
done
