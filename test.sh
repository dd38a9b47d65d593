#!/bin/bash
# Builds the program, the stand-ins and the tests, starts the stand-in SQL Server on a fresh database
# at the port of tests/App.config, runs the tests under Xvfb and stops what it started.
set -e
cd "$(dirname "$0")"
export MSBUILDDISABLENODEREUSE=1 UseSharedCompilation=false DOTNET_CLI_TELEMETRY_OPTOUT=1
dotnet build -nologo -v q stubs/SqlServerStandIn/SqlServerStandIn.vbproj
dotnet build -nologo -v q tests/ResetDefaultAccount.Tests.vbproj
port=$(grep -o '127\.0\.0\.1,[0-9]*' tests/App.config | cut -d, -f2)
data=$(mktemp -d)
dotnet stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll "$port" "$data/test.db" src/Database/Schema.sql &
server=$!
trap 'kill $server; rm -rf "$data"' EXIT
until (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null; do kill -0 $server; sleep 0.2; done
xvfb-run -a dotnet test --no-build tests/ResetDefaultAccount.Tests.vbproj
