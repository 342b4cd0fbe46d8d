#!/bin/bash
# Stand-in for SQL Server: starts a private PostgreSQL cluster listening on loopback only (made on
# the first start, found again on the next), the login sa and the MASTER database, then the TDS
# stand-in in the background. Settings: MOTIF_PG_PORT (54330), MOTIF_SQL_PORT (1433),
# MOTIF_SA_PASSWORD (Motif#2026), MOTIF_PG_DATA (/var/tmp/motifscore-sqlserver).
set -e
here=$(cd "$(dirname "$0")" && pwd)
export MOTIF_PG_PORT="${MOTIF_PG_PORT:-54330}" MOTIF_SQL_PORT="${MOTIF_SQL_PORT:-1433}"
password="${MOTIF_SA_PASSWORD:-Motif#2026}"
data="${MOTIF_PG_DATA:-/var/tmp/motifscore-sqlserver}"
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
if [ ! -f "$data/PG_VERSION" ]; then
  mkdir -p "$data"
  [ "$(id -u)" = 0 ] && chown postgres "$data"
  as_pg "$pgbin/initdb" -D "$data" -U postgres --auth-local=trust --auth-host=scram-sha-256 >/dev/null
fi
if ! as_pg "$pgbin/pg_ctl" -D "$data" status >/dev/null 2>&1; then
  as_pg "$pgbin/pg_ctl" -D "$data" -w -l "$data/server.log" \
    -o "-p $MOTIF_PG_PORT -c listen_addresses=127.0.0.1 -k $data" start >/dev/null
fi
psql_pg() { PGOPTIONS="-c client_min_messages=warning" as_pg psql -q -h "$data" -p "$MOTIF_PG_PORT" -U postgres -v ON_ERROR_STOP=1 "$@"; }
psql_pg -d postgres -v pw="$password" <<'SQL'
SELECT format('CREATE ROLE sa LOGIN SUPERUSER PASSWORD %L', :'pw') WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'sa') \gexec
SELECT format('ALTER ROLE sa PASSWORD %L', :'pw') \gexec
SELECT 'CREATE DATABASE master OWNER sa' WHERE NOT EXISTS (SELECT 1 FROM pg_database WHERE datname = 'master') \gexec
SQL
psql_pg -d master <<'SQL'
CREATE SCHEMA IF NOT EXISTS dbo AUTHORIZATION sa;
CREATE OR REPLACE VIEW dbo.sysdatabases AS
  SELECT upper(datname) AS name, current_setting('data_directory') || '/base/' || oid AS filename FROM pg_database;
SQL
exe="$here/bin/Debug/SqlServerStandIn.exe"
if ! (echo > "/dev/tcp/127.0.0.1/$MOTIF_SQL_PORT") 2>/dev/null; then
  nohup mono "$exe" server > "$data/standin.log" 2>&1 &
  for i in $(seq 50); do (echo > "/dev/tcp/127.0.0.1/$MOTIF_SQL_PORT") 2>/dev/null && break; sleep 0.2; done
fi
echo "SQL Server stand-in on 127.0.0.1:$MOTIF_SQL_PORT (PostgreSQL on 127.0.0.1:$MOTIF_PG_PORT, data in $data)"
