#!/bin/bash
# Starts the stand-in for the ERP's SQL Server database: MariaDB as root on 127.0.0.1, with its own
# port and socket (JK_DB_PORT, default 3317; data in JK_DB_DIR, default /tmp/jk_db). Idempotent:
# initialises the data folder once, starts the server when it isn't running, loads schema.sql
# when the database CDN is missing.
set -e
D=${JK_DB_DIR:-/tmp/jk_db}
S="--socket=$D/mysqld.sock"
if ! mariadb-admin $S ping >/dev/null 2>&1; then
  mkdir -p "$D"
  [ -d "$D/data/mysql" ] || mariadb-install-db --user=root --datadir="$D/data" >"$D/install.log"
  mariadbd --user=root --datadir="$D/data" $S --port="${JK_DB_PORT:-3317}" --bind-address=127.0.0.1 >"$D/server.log" 2>&1 &
  for i in $(seq 60); do mariadb-admin $S ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb $S -e "USE CDN" 2>/dev/null || mariadb $S --default-character-set=utf8mb4 <"$(dirname "$0")/schema.sql"
