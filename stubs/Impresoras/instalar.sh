#!/bin/sh
# Ticket printers for BioSign on CUPS (Debian's cups package), whose jobs end up in files:
#   instalar.sh <folder> <queue name>...   e.g. instalar.sh /var/spool/biosign SEWOO_LK-T20 Termica
# Each queue writes its jobs to <folder>/<queue name>.txt through the backend "archivo".
set -e
carpeta=$1; shift
install -m 700 "$(dirname "$0")/archivo" /usr/lib/cups/backend/archivo
mkdir -p "$carpeta"
colas() { for cola in "$@"; do lpadmin -p "$cola" -E -v "archivo:$carpeta/$cola.txt" -m raw 2>/dev/null || return 1; done; }
# Starts cupsd when none runs (one that is still ending is waited for).
for i in 1 2 3 4 5 6 7 8 9 10 11 12 13 14 15; do
  colas "$@" && exit 0
  pgrep -x cupsd >/dev/null || cupsd
  sleep 1
done
exit 1
