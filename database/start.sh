#!/bin/bash
# The database side, started on this machine: PostgreSQL 15 with FabOperations and FabSupplier
# created afresh from database/*.sql, the SQL Server stand-in (stubs/SqlServer) in front of it on
# 127.0.0.1:1433, and the registry value that the parts read for the server's name.
set -e
cd "$(dirname "$0")/.."
PGBIN=/usr/lib/postgresql/15/bin
PGDATA=/var/tmp/fab-postgres
PGPORT=5433
LISTEN=127.0.0.1:1433

[ -x $PGBIN/postgres ] || DEBIAN_FRONTEND=noninteractive apt-get install -y postgresql-15
if [ ! -d $PGDATA ]; then
    install -d -o postgres $PGDATA
    runuser -u postgres -- $PGBIN/initdb -D $PGDATA -A trust -U postgres -E UTF8 >/dev/null
fi
runuser -u postgres -- $PGBIN/pg_ctl -D $PGDATA status >/dev/null ||
    runuser -u postgres -- $PGBIN/pg_ctl -D $PGDATA -w -l $PGDATA/server.log \
        -o "-p $PGPORT -k /tmp -c listen_addresses=127.0.0.1" start >/dev/null

if [ -f /tmp/fab-sqlserver.pid ]; then kill "$(cat /tmp/fab-sqlserver.pid)" 2>/dev/null || true; fi
for db in FabOperations FabSupplier; do
    psql -h 127.0.0.1 -p $PGPORT -U postgres -q -c "DROP DATABASE IF EXISTS \"$db\" WITH (FORCE)" -c "CREATE DATABASE \"$db\""
    psql -h 127.0.0.1 -p $PGPORT -U postgres -q -v ON_ERROR_STOP=1 -d $db -f database/$db.sql
done

dotnet build stubs/SqlServer -v q -nologo >/dev/null
nohup dotnet stubs/SqlServer/bin/SqlServer.dll --listen $LISTEN --schema database \
    --postgres "Host=127.0.0.1;Port=$PGPORT;Username=postgres" >/tmp/fab-sqlserver.log 2>&1 &
echo $! >/tmp/fab-sqlserver.pid
until grep -q listening /tmp/fab-sqlserver.log; do
    kill -0 "$(cat /tmp/fab-sqlserver.pid)" || { cat /tmp/fab-sqlserver.log; exit 1; }
    sleep 0.2
done

csharp -e "Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@\"Software\\Fenvilor International, Inc.\\General.NET\").SetValue(\"Server Name\", \"${LISTEN/:/,}\");"
