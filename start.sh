#!/usr/bin/env bash
# Starts the SQL Server stand-in on the port of My.Settings.ConnString (database made from db/*.sql when missing),
# then the program under Mono; the stand-in stops when the program ends.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Kusto.sln -v q -nologo
mkdir -p data
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe 51433 data/Kusto.db db/Kusto.sql db/MaterialPredpis.sql > data/server.log &
server=$!
trap 'kill $server' EXIT
until grep -q listening data/server.log; do sleep 0.2; done
MONO_IOMAP=all mono src/bin/Debug/Kusto.exe
