#!/usr/bin/env bash
# Starts (start) or stops (stop) what the library needs on this machine, each on 127.0.0.1:
# MariaDB with the Detail database (db/server.sh).
set -uo pipefail
cd "$(dirname "$0")"
case "${1:-start}" in
  start)
    bash db/server.sh start || exit 1
    # (re)create the database when it is missing, or always when asked (test runs)
    if [ "${DETAIL_DB_RESET:-0}" = 1 ] || ! mariadb --defaults-file="${DETAIL_DB_DIR:-/tmp/detail-mariadb}/my.cnf" -uroot -e "USE Detail" 2>/dev/null; then
      bash db/server.sh reset || exit 1
    fi ;;
  stop)
    bash db/server.sh stop ;;
  *) echo "usage: services.sh start|stop"; exit 2 ;;
esac
