#!/bin/bash
# Starts the SQL Server stand-in: PostgreSQL 15 (Debian's postgresql package) with the role and
# database the stand-in uses, then the stand-in itself (TDS on 127.0.0.1:1433) in the background.
# Does nothing that is already done; returns when 127.0.0.1:1433 accepts connections.
# Build first: dotnet build stubs/SqlServer/SqlServerStandIn.vbproj -o <dir>; pass <dir> as $1 or
# SQLSTANDIN_BIN (default: stubs/SqlServer/bin). Log: $SQLSTANDIN_LOG (default /tmp/sqlserver-standin.log).
set -e
HERE=$(cd "$(dirname "$0")" && pwd)
BIN=${1:-${SQLSTANDIN_BIN:-$HERE/bin}}
LOG=${SQLSTANDIN_LOG:-/tmp/sqlserver-standin.log}
USER_NAME=${SQLSTANDIN_ADMIN_USER:-sa}
PASSWORD=${SQLSTANDIN_ADMIN_PASSWORD:-Stand-in.1433}
PGDB=${SQLSTANDIN_PG_DATABASE:-sqlserver}

port_open() { (exec 3<>/dev/tcp/127.0.0.1/"$1") 2>/dev/null; }
as_postgres() { if [ "$(id -un)" = postgres ]; then sh -c "$1"; else su postgres -s /bin/sh -c "$1"; fi; }

if ! port_open 5432; then
  pg_ctlcluster 15 main start
  for i in $(seq 1 30); do port_open 5432 && break; sleep 1; done
fi
as_postgres "psql -qtAc \"SELECT 1 FROM pg_roles WHERE rolname='$USER_NAME'\"" | grep -q 1 || \
  as_postgres "psql -qc \"CREATE ROLE \\\"$USER_NAME\\\" LOGIN SUPERUSER PASSWORD '$PASSWORD'\""
as_postgres "psql -qtAc \"SELECT 1 FROM pg_database WHERE datname='$PGDB'\"" | grep -q 1 || \
  as_postgres "createdb -O '$USER_NAME' '$PGDB'"

if port_open 1433; then exit 0; fi
if [ ! -f "$BIN/SqlServerStandIn.dll" ]; then echo "SqlServerStandIn.dll not found in $BIN" >&2; exit 1; fi
nohup dotnet "$BIN/SqlServerStandIn.dll" >>"$LOG" 2>&1 &
echo $! > "${SQLSTANDIN_PIDFILE:-/tmp/sqlserver-standin.pid}"
for i in $(seq 1 60); do
  port_open 1433 && exit 0
  sleep 0.5
done
echo "SQL Server stand-in did not start; see $LOG" >&2
exit 1
