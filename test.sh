#!/usr/bin/env bash
# Builds the program, the stand-ins and the tests, then runs the tests under Xvfb against a fresh
# SQL Server stand-in. Installs Mono, Xvfb and sqlite3 when they are missing.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v sqlite3 >/dev/null; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb xauth sqlite3 >/dev/null
fi
dotnet build stubs/SqlServer/SqlServer.vbproj -c Release -v q -nologo
dotnet build tests/Tests.vbproj -c Release -v q -nologo
data=$(mktemp -d)
mono stubs/SqlServer/bin/Release/net48/SqlServer.exe 14330 "$data/Stocktake.db" src/Schema.sql > "$data/server.log" 2>&1 &
server=$!
trap 'kill $server 2>/dev/null; rm -rf "$data"' EXIT
for i in $(seq 50); do grep -q listening "$data/server.log" && break; sleep 0.2; done
# The runner runs beside the tests without an AppDomain of their own, with their settings as its
# .config: unloading a test domain runs WinForms finalizers after Mono has closed the display.
out=tests/bin/Release/net48
cp "$HOME"/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.* "$out"
cp src/App.config "$out/xunit.console.exe.config"
export MONO_IOMAP=all
xvfb-run -a -s "-screen 0 1024x768x24" mono "$out/xunit.console.exe" "$out/Tests.dll" -noappdomain "$@"
