# Starts and stops MariaDB as SQL Server's stand-in: MSSQL mode, lower-case table names, 127.0.0.1:3316,
# a temporary data folder. Used by .ci/run and the README's start steps (source it, then db_start).
DB_PORT=${DB_PORT:-3316}
db_start() {
  DB_DIR=$(mktemp -d /tmp/recorrente-db.XXXXXX)
  mariadb-install-db --auth-root-authentication-method=normal --datadir="$DB_DIR/data" >"$DB_DIR/install.log" 2>&1
  mariadbd --user=root --datadir="$DB_DIR/data" --socket="$DB_DIR/sock" --bind-address=127.0.0.1 --port="$DB_PORT" \
    --sql-mode=MSSQL --lower-case-table-names=1 --skip-log-bin >"$DB_DIR/server.log" 2>&1 &
  DB_PID=$!
  for _ in $(seq 1 60); do
    mariadb --protocol=TCP -h 127.0.0.1 -P "$DB_PORT" -u root -e 'SELECT 1' >/dev/null 2>&1 && return 0
    sleep 1
  done
  cat "$DB_DIR/server.log"; return 1
}
db_stop() {
  [ -n "${DB_PID:-}" ] && kill "$DB_PID" 2>/dev/null && wait "$DB_PID" 2>/dev/null
  [ -n "${DB_DIR:-}" ] && rm -rf "$DB_DIR"
  return 0
}
