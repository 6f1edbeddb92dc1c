#!/usr/bin/env bash
# Starts the project's MariaDB on 127.0.0.1 with the port, database, user and password that
# example/App.config names, and loads the schema in Zallevia.Framework/db (then any SQL files given).
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
conn=$(sed -n 's/.*connectionString="\([^"]*\)".*/\1/p' "$root/example/App.config" | head -1)
setting() { echo "$conn" | tr ';' '\n' | sed -n "s/^ *$1 *= *//Ip" | head -1; }
port=$(setting Port); db=$(setting Database); user=$(setting 'User ID'); pass=$(setting Password)
data="$root/.data/mariadb"; sock="$data/mysqld.sock"
if ! mariadb-admin --protocol=socket -S "$sock" ping >/dev/null 2>&1; then
  if [ ! -d "$data/mysql" ]; then
    mkdir -p "$data"
    mariadb-install-db --no-defaults --datadir="$data" --user=root --auth-root-authentication-method=socket >/dev/null
  fi
  nohup mariadbd --no-defaults --datadir="$data" --socket="$sock" --port="$port" --bind-address=127.0.0.1 \
    --user=root --skip-log-bin --log-error="$data/error.log" >/dev/null 2>&1 &
  for _ in $(seq 60); do mariadb-admin --protocol=socket -S "$sock" ping >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb -S "$sock" -e "CREATE DATABASE IF NOT EXISTS \`$db\` CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
  CREATE USER IF NOT EXISTS '$user'@'127.0.0.1' IDENTIFIED BY '$pass';
  GRANT ALL ON \`$db\`.* TO '$user'@'127.0.0.1';"
for f in "$root"/Zallevia.Framework/db/*.sql "$@"; do mariadb -S "$sock" "$db" < "$f"; done
