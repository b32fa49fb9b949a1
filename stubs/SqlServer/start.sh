#!/usr/bin/env bash
# Starts PostgreSQL, makes the login and database the program uses (lds / lds, odvjetnik) and starts
# the SQL Server stand-in on 127.0.0.1 at LDS_SQL_PORT (14330). Safe to run again.
set -euo pipefail
cd "$(dirname "$0")"
port=${LDS_SQL_PORT:-14330}
if [ -z "$(pg_lsclusters -h)" ]; then pg_createcluster "$(ls /usr/lib/postgresql | sort -n | tail -1)" main; fi
read -r version cluster status < <(pg_lsclusters -h | awk '{print $1, $2, $4}' | head -1)
[ "$status" = online ] || pg_ctlcluster "$version" "$cluster" start
psql() { su postgres -c "psql -v ON_ERROR_STOP=1 -tAc \"$1\""; }
[ "$(psql "SELECT 1 FROM pg_roles WHERE rolname='lds'")" = 1 ] || psql "CREATE ROLE lds LOGIN PASSWORD 'lds'"
[ "$(psql "SELECT 1 FROM pg_database WHERE datname='odvjetnik'")" = 1 ] || psql "CREATE DATABASE odvjetnik OWNER lds"
if ! (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; then
    dotnet build -nologo -v q SqlServerStandIn.csproj >/dev/null
    nohup dotnet bin/Debug/net10.0/SqlServerStandIn.dll --port "$port" </dev/null >/tmp/sqlserver-standin.log 2>&1 &
    for _ in $(seq 50); do (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.2; done
fi
echo "SQL Server stand-in: Data Source=127.0.0.1,$port;User ID=lds;Password=lds;Initial Catalog=odvjetnik"
