#!/usr/bin/env bash
# Starts the project's private MariaDB on 127.0.0.1 (data in .data/mariadb; the port is the one in
# launcher/App.config) unless it runs, and creates database $1 from db/schema.sql the first time,
# with db/sample.sql when $2 is "sample". With $2 "fresh" the database is made anew, empty.
set -euo pipefail
cd "$(dirname "$0")/.."
PORT=$(grep -o 'Port=[0-9]*' launcher/App.config | cut -d= -f2)
DIR=$PWD/.data/mariadb
SQL="mariadb --no-defaults -h127.0.0.1 -P$PORT -uroot"
if [ ! -d "$DIR/mysql" ]; then
  mkdir -p "$DIR"
  mariadb-install-db --no-defaults --datadir="$DIR" --user=root --auth-root-authentication-method=normal \
    --skip-test-db >"$DIR/install.log" 2>&1
fi
if ! $SQL -e "select 1" >/dev/null 2>&1; then
  mariadbd --no-defaults --datadir="$DIR" --socket="$DIR/mysqld.sock" --port="$PORT" --bind-address=127.0.0.1 \
    --pid-file="$DIR/mysqld.pid" --lower-case-table-names=1 --user=root --log-error="$DIR/err.log" >/dev/null 2>&1 &
  for _ in $(seq 60); do $SQL -e "select 1" >/dev/null 2>&1 && break; sleep 1; done
fi
[ "${2:-}" = fresh ] && $SQL -e "drop database if exists $1"
if ! $SQL -e "use $1" 2>/dev/null; then
  $SQL -e "create database $1"
  $SQL "$1" < db/schema.sql
  if [ "${2:-}" = sample ]; then $SQL "$1" < db/sample.sql; fi
fi
