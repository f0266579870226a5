#!/bin/bash
# Local MariaDB for the Detail database: bash db/server.sh start|stop|reset
#   start  starts Debian's mariadbd on 127.0.0.1 (no system service), initialising the data folder when empty
#   reset  (re)creates the database Detail from db/[0-9]*.sql, in name order, and the user detail/detail
#   stop   stops it
# Settings: DETAIL_DB_PORT (default 33306), DETAIL_DB_DIR (default /tmp/detail-mariadb).
set -e
PORT=${DETAIL_DB_PORT:-33306}
DIR=${DETAIL_DB_DIR:-/tmp/detail-mariadb}
HERE=$(cd "$(dirname "$0")" && pwd)
CNF=$DIR/my.cnf
SOCK=$DIR/sock

client() { mariadb --defaults-file="$CNF" -uroot "$@"; }
alive() { mariadb-admin --defaults-file="$CNF" -uroot ping >/dev/null 2>&1; }

write_cnf() {
    mkdir -p "$DIR/data"
    cat >"$CNF" <<EOF
[client]
default-character-set=utf8mb4
socket=$SOCK
port=$PORT
[mariadbd]
datadir=$DIR/data
socket=$SOCK
port=$PORT
bind-address=127.0.0.1
pid-file=$DIR/mariadbd.pid
log-error=$DIR/error.log
lower_case_table_names=1
character-set-server=utf8mb4
collation-server=utf8mb4_general_ci
skip-name-resolve
innodb_buffer_pool_size=64M
innodb_log_file_size=16M
innodb_flush_log_at_trx_commit=2
EOF
}

start() {
    write_cnf
    alive && return 0
    if [ ! -d "$DIR/data/mysql" ]; then
        mariadb-install-db --defaults-file="$CNF" --user=root --auth-root-authentication-method=normal \
            --skip-test-db >"$DIR/install.log" 2>&1 || { cat "$DIR/install.log" >&2; exit 1; }
    fi
    nohup setsid mariadbd --defaults-file="$CNF" --user=root >/dev/null 2>&1 </dev/null &
    local pid=$!
    for _ in $(seq 1 150); do
        alive && return 0
        kill -0 $pid 2>/dev/null || break
        sleep 0.2
    done
    echo "MariaDB did not start; see $DIR/error.log" >&2
    tail -n 20 "$DIR/error.log" >&2
    exit 1
}

stop() {
    [ -f "$CNF" ] || return 0
    alive || return 0
    mariadb-admin --defaults-file="$CNF" -uroot shutdown
}

reset() {
    alive || { echo "MariaDB is not running (bash db/server.sh start)" >&2; exit 1; }
    client -e "DROP DATABASE IF EXISTS Detail; CREATE DATABASE Detail CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;"
    for f in "$HERE"/[0-9]*.sql; do
        client Detail <"$f" || { echo "error in $f" >&2; exit 1; }
    done
    client -e "CREATE USER IF NOT EXISTS 'detail'@'127.0.0.1' IDENTIFIED BY 'detail';
CREATE USER IF NOT EXISTS 'detail'@'localhost' IDENTIFIED BY 'detail';
GRANT ALL PRIVILEGES ON Detail.* TO 'detail'@'127.0.0.1';
GRANT ALL PRIVILEGES ON Detail.* TO 'detail'@'localhost';
FLUSH PRIVILEGES;"
}

case "$1" in
    start) start ;;
    stop) stop ;;
    reset) reset ;;
    *) echo "usage: $0 start|stop|reset" >&2; exit 2 ;;
esac
