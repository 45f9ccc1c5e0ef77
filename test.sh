#!/usr/bin/env bash
# Builds everything, starts the SQL Server stand-in on a fresh database file, and runs the tests
# under Xvfb on a Swiss German desktop.
set -euo pipefail
cd "$(dirname "$0")"
export LANG=de_CH.UTF-8 MONO_IOMAP=all DOTNET_CLI_UI_LANGUAGE=en
dotnet build stubs/SqlServer -v q -nologo
db=$(mktemp -u /tmp/edoka-test-XXXXXX.db)
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 1433 "$db" db/edoka.sql &
server=$!
trap 'kill $server; rm -f "$db"' EXIT
until (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; do sleep 0.2; done
xvfb-run -a dotnet test tests/EDKB04GUI.Tests
