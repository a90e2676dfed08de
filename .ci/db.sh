# Starts and stops SQL Server's stand-in: MariaDB (MSSQL mode, lower-case table names, 127.0.0.1:3316, a
# temporary data folder) and, in front of it, the TDS server of stubs/SqlServer/Tds that answers SqlClient on
# 127.0.0.1:14330 (built first). Used by .ci/run and the README's start steps (source it, then db_start).
DB_PORT=${DB_PORT:-3316}
TDS_PORT=${TDS_PORT:-14330}
TDS_DIR="$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)/stubs/SqlServer/Tds"
db_start() {
  DB_DIR=$(mktemp -d /tmp/recorrente-db.XXXXXX)
  mariadb-install-db --auth-root-authentication-method=normal --datadir="$DB_DIR/data" >"$DB_DIR/install.log" 2>&1
  mariadbd --user=root --datadir="$DB_DIR/data" --socket="$DB_DIR/sock" --bind-address=127.0.0.1 --port="$DB_PORT" \
    --sql-mode=MSSQL --lower-case-table-names=1 --skip-log-bin >"$DB_DIR/server.log" 2>&1 &
  DB_PID=$!
  dotnet build "$TDS_DIR/TdsStandIn.vbproj" >"$DB_DIR/tds-build.log" 2>&1 \
    || { cat "$DB_DIR/tds-build.log"; return 1; }
  mono "$TDS_DIR/bin/Debug/net48/TdsStandIn.exe" "$TDS_PORT" "Server=127.0.0.1;Port=$DB_PORT;User ID=root;Password=" >"$DB_DIR/tds.log" 2>&1 &
  TDS_PID=$!
  for _ in $(seq 1 60); do
    mariadb --protocol=TCP -h 127.0.0.1 -P "$DB_PORT" -u root -e 'SELECT 1' >/dev/null 2>&1 \
      && (exec 3<>"/dev/tcp/127.0.0.1/$TDS_PORT") 2>/dev/null && return 0
    sleep 1
  done
  cat "$DB_DIR/server.log" "$DB_DIR/tds.log"; return 1
}
db_stop() {
  [ -n "${TDS_PID:-}" ] && kill "$TDS_PID" 2>/dev/null && wait "$TDS_PID" 2>/dev/null || true
  [ -n "${DB_PID:-}" ] && kill "$DB_PID" 2>/dev/null && wait "$DB_PID" 2>/dev/null
  [ -n "${DB_DIR:-}" ] && rm -rf "$DB_DIR"
  return 0
}
