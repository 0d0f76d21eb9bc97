#!/usr/bin/env bash
# Stands in for the King ERP database server (SQL Anywhere, reached over ODBC through the DSN
# KingDataDigger_<ADMIN>): starts MariaDB in a scratch directory with the KingSystem schema, the
# SELECT TOP front before it, and writes the unixODBC driver and DSN entries. Run as root; it
# installs nothing (needs mariadb-server, odbc-mariadb, unixodbc, python3) and can run again.
# Settings: KINGDB_DIR (/tmp/kingdb), KINGDB_PORT (front, 2638), KINGDB_DB_PORT (MariaDB, 33306),
# KINGDB_ADMIN (administration code in the DSN name, TEST).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
dir=${KINGDB_DIR:-/tmp/kingdb}
port=${KINGDB_PORT:-2638}
db_port=${KINGDB_DB_PORT:-33306}
admin=${KINGDB_ADMIN:-TEST}
sock=$dir/mariadb.sock

wait_for() { for _ in $(seq 100); do "$@" >/dev/null 2>&1 && return 0; sleep 0.2; done; "$@"; }
open_port() { (exec 3<>"/dev/tcp/127.0.0.1/$1"); }

if ! mariadb-admin --socket="$sock" ping >/dev/null 2>&1; then
  if [ ! -d "$dir/data/mysql" ]; then
    mkdir -p "$dir/data"
    mariadb-install-db --no-defaults --user=root --datadir="$dir/data" --lower-case-table-names=1 >"$dir/install.log" 2>&1
  fi
  mariadbd --no-defaults --user=root --datadir="$dir/data" --socket="$sock" --pid-file="$dir/mariadb.pid" \
    --bind-address=127.0.0.1 --port="$db_port" --skip-grant-tables --skip-ssl --lower-case-table-names=1 \
    --sql-mode=ANSI_QUOTES,STRICT_TRANS_TABLES,ERROR_FOR_DIVISION_BY_ZERO,NO_ENGINE_SUBSTITUTION \
    --log-error="$dir/mariadb.log" </dev/null >/dev/null 2>&1 &
  wait_for mariadb-admin --socket="$sock" ping
fi
if [ -z "$(mariadb --socket="$sock" -N -e "SHOW DATABASES LIKE 'kingsystem'")" ]; then
  mariadb --socket="$sock" <"$here/schema.sql"
fi

if ! open_port "$port" 2>/dev/null; then
  nohup python3 "$here/front.py" "$port" "$db_port" </dev/null >"$dir/front.log" 2>&1 &
  wait_for open_port "$port"
fi

driver=$(dpkg -L odbc-mariadb | grep '/libmaodbc\.so$' | head -n1)
odbcinst -q -d -n "MariaDB KingSystem" >/dev/null 2>&1 || odbcinst -i -d -r >/dev/null <<EOF
[MariaDB KingSystem]
Description=MariaDB Connector/ODBC for the King ERP database stand-in
Driver=$driver
EOF
odbcinst -i -s -l -r >/dev/null <<EOF
[KingDataDigger_$admin]
Driver=MariaDB KingSystem
Description=King ERP database stand-in (MariaDB behind the SELECT TOP front)
Server=127.0.0.1
Port=$port
TCPIP=1
Database=KingSystem
EOF
