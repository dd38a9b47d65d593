#!/bin/bash
# Builds ResetDefaultAccount, starts the stand-in SQL Server (unless it is already listening on the
# port of src/App.config) and runs the wizard under Mono.
set -e
cd "$(dirname "$0")"
dotnet build -v q -nologo stubs/SqlServerStandIn/SqlServerStandIn.vbproj >/dev/null
dotnet build -v q -nologo src/ResetDefaultAccount.vbproj >/dev/null
port=$(grep -o '127\.0\.0\.1,[0-9]*' src/App.config | cut -d, -f2)
if ! (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null; then
    dotnet stubs/SqlServerStandIn/bin/Debug/net10.0/SqlServerStandIn.dll "$port" ResetDefaultAccount.db src/Database/Schema.sql &
    until (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null; do sleep 0.2; done
fi
MONO_IOMAP=all exec mono src/bin/Debug/net48/ResetDefaultAccount.exe
