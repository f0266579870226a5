#!/usr/bin/env bash
# Starts (start) or stops (stop) what the library needs on this machine, each on 127.0.0.1:
# MariaDB with the Detail database (db/server.sh), the SQL Server stand-in (stubs/SqlServer, port 14330),
# the mail stand-in (stubs/MailServer, SMTP port 2525, messages as .eml in $DETAIL_MAIL_DIR) and the printer (CUPS).
# Logs and pids go to $DETAIL_RUN (default /tmp/detail-run).
set -uo pipefail
cd "$(dirname "$0")"
RUN=${DETAIL_RUN:-/tmp/detail-run}
mkdir -p "$RUN"

# listening PORT: true when something answers on 127.0.0.1:PORT
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

# spawn NAME PORT COMMAND...: starts COMMAND in the background unless PORT answers, then waits for it
spawn() {
  local name=$1 port=$2; shift 2
  listening "$port" && return 0
  nohup setsid "$@" >"$RUN/$name.log" 2>&1 </dev/null &
  echo $! >"$RUN/$name.pid"
  for _ in $(seq 1 100); do listening "$port" && return 0; sleep 0.2; done
  echo "$name did not start:"; tail -n 20 "$RUN/$name.log"; return 1
}

# Printer stand-in: CUPS with the cups-pdf queue "PDF" as default printer (a print lands in $HOME/PDF/*.pdf).
start_printer() {
  lpstat -r 2>/dev/null | grep -q "is running" || {
    /usr/sbin/cupsd || return 1
    for _ in $(seq 1 50); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.1; done; }
  lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null || return 1
  lpstat -d 2>/dev/null | grep -q ": PDF$" || lpadmin -d PDF
}

case "${1:-start}" in
  start)
    bash db/server.sh start || exit 1
    # (re)create the database when it is missing, or always when asked (test runs)
    if [ "${DETAIL_DB_RESET:-0}" = 1 ] || ! mariadb --defaults-file="${DETAIL_DB_DIR:-/tmp/detail-mariadb}/my.cnf" -uroot -e "USE Detail" 2>/dev/null; then
      bash db/server.sh reset || exit 1
    fi
    dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q -clp:ErrorsOnly >/dev/null || exit 1
    spawn sqlserver 14330 dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll --port 14330 || exit 1
    dotnet build stubs/MailServer/MailServer.vbproj -nologo -v q -clp:ErrorsOnly >/dev/null || exit 1
    spawn mailserver 2525 dotnet stubs/MailServer/bin/Debug/net10.0/MailServer.dll "${DETAIL_MAIL_DIR:-/tmp/detail-mail}" 2525 || exit 1
    start_printer || { echo "printer stand-in did not start"; exit 1; } ;;
  stop)
    for f in "$RUN"/*.pid; do [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null; rm -f "$f"; done
    [ -f /run/cups/cupsd.pid ] && kill "$(cat /run/cups/cupsd.pid)" 2>/dev/null
    bash db/server.sh stop ;;
  *) echo "usage: services.sh start|stop"; exit 2 ;;
esac
