#!/usr/bin/env bash
# Stand-in SQL Server (a small TDS listener handing each statement to PostgreSQL).
# start.sh        : own PostgreSQL 15 cluster up, seed/NAME.sql loaded into database NAME if missing,
#                   stand-in started in the background unless its port already answers.
# start.sh stop   : stops the stand-in (not PostgreSQL).
# start.sh reset  : drops and reloads the seed databases (then starts as above).
# Env: JK_PG_DIR (cluster folder), JK_SQL_PORT, JK_SQL_SEED (seed folder), JK_SQL_LOG.
set -euo pipefail
DIR=$(cd "$(dirname "$0")" && pwd)
PGBIN=/usr/lib/postgresql/15/bin
PGDATA=${JK_PG_DIR:-/tmp/jk_pg}
SEED=${JK_SQL_SEED:-$DIR/seed}
PORT=${JK_SQL_PORT:-$(sed -n 's/^Port=//p' "$DIR/SqlServer.ini" | tr -d '\r')}
PGPORT=$(grep -oP '^PostgreSQL=.*Port=\K[0-9]+' "$DIR/SqlServer.ini")
LOG=${JK_SQL_LOG:-/tmp/jk_sqlserver.$PORT.log}
PIDFILE=/tmp/jk_sqlserver.$PORT.pid
export JK_SQL_PORT=$PORT JK_SQL_SEED=$SEED
up() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
psq() { "$PGBIN/psql" -h 127.0.0.1 -p "$PGPORT" -U postgres -X -q -v ON_ERROR_STOP=1 "$@"; }

if [ "${1:-}" = stop ]; then
  [ -f "$PIDFILE" ] && kill "$(cat "$PIDFILE")" 2>/dev/null || true
  rm -f "$PIDFILE"; exit 0
fi

# PostgreSQL: a cluster of our own, trust authentication, 127.0.0.1 only.
if ! up "$PGPORT"; then
  if [ ! -f "$PGDATA/PG_VERSION" ]; then
    mkdir -p "$PGDATA"; chown postgres: "$PGDATA"
    su postgres -s /bin/sh -c "$PGBIN/initdb -D '$PGDATA' -U postgres --auth=trust -E UTF8 --locale=C.UTF-8" >/dev/null
  fi
  su postgres -s /bin/sh -c "$PGBIN/pg_ctl -D '$PGDATA' -l '$PGDATA/server.log' -w -o \"-p $PGPORT -c listen_addresses=127.0.0.1 -k '$PGDATA'\" start" >/dev/null
fi

# Seed databases, named after their files (case kept).
for f in "$SEED"/*.sql; do
  [ -e "$f" ] || continue
  db=$(basename "$f" .sql)
  [ "${1:-}" = reset ] && psq -d postgres -c "DROP DATABASE IF EXISTS \"$db\" WITH (FORCE)"
  if [ -z "$(psq -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '$db'")" ]; then
    psq -d postgres -c "CREATE DATABASE \"$db\""
    psq -d "$db" -f "$f" >/dev/null
  fi
done

# The stand-in itself.
if ! up "$PORT"; then
  DLL=$(ls -t "$DIR"/bin/{Release,Debug}/net10.0/SqlServer.dll 2>/dev/null | head -1 || true)   # newest build
  if [ -z "$DLL" ]; then
    dotnet build -c Release "$DIR/SqlServer.vbproj" >/dev/null
    DLL=$DIR/bin/Release/net10.0/SqlServer.dll
  fi
  nohup dotnet "$DLL" "$DIR" >>"$LOG" 2>&1 &
  echo $! >"$PIDFILE"
  for _ in $(seq 60); do up "$PORT" && break; sleep 0.5; done
  up "$PORT" || { echo "stand-in SQL Server did not start, see $LOG" >&2; exit 1; }
fi
echo "stand-in SQL Server on 127.0.0.1:$PORT (PostgreSQL on $PGPORT)"
