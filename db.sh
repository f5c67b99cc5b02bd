#!/usr/bin/env bash
# Starts the local MariaDB on 127.0.0.1:3306 (data in $ALRONIX_DB_DIR) unless one answers there
# already, and creates the database named in $1 (default alronix) when it is missing.
set -euo pipefail
dir=${ALRONIX_DB_DIR:-/tmp/alronix-db}
sock=$dir/mysqld.sock
if ! mysqladmin --protocol=tcp -h127.0.0.1 -P3306 -uroot status >/dev/null 2>&1; then
  if [ ! -d "$dir/mysql" ]; then
    mkdir -p "$dir"
    mysql_install_db --user=root --datadir="$dir" --auth-root-authentication-method=normal >/dev/null
  fi
  (mysqld --user=root --datadir="$dir" --socket="$sock" --port=3306 --bind-address=127.0.0.1 --lower-case-table-names=1 \
    --pid-file="$dir/mysqld.pid" --log-error="$dir/error.log" >/dev/null 2>&1 &)
  for i in $(seq 60); do
    mysqladmin --protocol=tcp -h127.0.0.1 -P3306 -uroot status >/dev/null 2>&1 && break
    sleep 1
  done
fi
mysql --protocol=tcp -h127.0.0.1 -P3306 -uroot -e "CREATE DATABASE IF NOT EXISTS \`${1:-alronix}\` CHARACTER SET utf8mb4"
