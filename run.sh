#!/usr/bin/env bash
# Starts the program under Mono on the current DISPLAY, with the SQL Server stand-in running on
# src/Schema.sql (its database in ~/.download-utility) and the device folder DEVICE_FOLDER
# (default ~/Device). Builds first when needed.
set -euo pipefail
cd "$(dirname "$0")"
exe=src/bin/Release/net48/DownloadUtility.exe
[ -f "$exe" ] || dotnet build src/DownloadUtility.vbproj -c Release -v q -nologo
[ -f stubs/SqlServer/bin/Release/net48/SqlServer.exe ] || dotnet build stubs/SqlServer/SqlServer.vbproj -c Release -v q -nologo
mkdir -p ~/.download-utility
if ! (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null; then
    nohup mono stubs/SqlServer/bin/Release/net48/SqlServer.exe 14330 ~/.download-utility/Stocktake.db src/Schema.sql > ~/.download-utility/server.log 2>&1 &
    for i in $(seq 50); do grep -q listening ~/.download-utility/server.log && break; sleep 0.2; done
fi
# Mono names every other Mono process after the runtime's binary, so the program runs through a
# copy of the runtime named after it: that is the name Main's single-copy check looks for.
[ -x "${exe%.exe}" ] || cp "$(readlink -f "$(command -v mono)")" "${exe%.exe}"
export DEVICE_FOLDER="${DEVICE_FOLDER:-$HOME/Device}" MONO_IOMAP=all
exec "${exe%.exe}" "$exe"
