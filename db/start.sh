#!/bin/bash
# Starts the PostgreSQL stand-in for SQL Server on 127.0.0.1, port 55432, and
# loads into a new database bpams the SQL Server dialect (stubs/sqlserver/*.sql) and db/schema.sql.
set -e
cd "$(dirname "$0")/.."
PORT=55432
DATA=/tmp/bpams-pg-$PORT
BIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
# Each run starts a server of its own: one left from an earlier run may be stopping, or its files may name
# a process id that another process holds now.
as_pg "$BIN/pg_ctl" -D "$DATA" -m immediate stop >/dev/null 2>&1 || true
rm -rf "$DATA" /tmp/.s.PGSQL.$PORT /tmp/.s.PGSQL.$PORT.lock; mkdir -p "$DATA"; [ "$(id -u)" = 0 ] && chown postgres "$DATA"
as_pg "$BIN/initdb" -D "$DATA" -U postgres --auth=trust >/dev/null
as_pg "$BIN/pg_ctl" -D "$DATA" -l "$DATA/log" -w -o "-h 127.0.0.1 -p $PORT -k /tmp -c fsync=off" start >/dev/null
PSQL="env PGOPTIONS=-cclient_min_messages=warning psql -h 127.0.0.1 -p $PORT -U postgres -v ON_ERROR_STOP=1 -q"
$PSQL -d postgres -c "DROP DATABASE IF EXISTS bpams" -c "CREATE DATABASE bpams"
$PSQL -d bpams -c "CREATE SCHEMA dbo" -c "ALTER DATABASE bpams SET search_path = dbo, public" \
  -c "ALTER DATABASE bpams SET DateStyle = 'ISO, MDY'"
for f in stubs/sqlserver/*.sql db/schema.sql; do $PSQL -d bpams -f "$f"; done
