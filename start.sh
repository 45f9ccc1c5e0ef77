#!/usr/bin/env bash
# Builds the program and starts it under Mono with its stand-ins: the SQL Server stand-in on
# 127.0.0.1:1433 with the database file edoka.db, and the MQ stand-in's queues under ./queues.
# DISPLAY must name an X server.
set -euo pipefail
cd "$(dirname "$0")"
export LANG=de_CH.UTF-8 MONO_IOMAP=all
dotnet build stubs/SqlServer -v q -nologo
dotnet build src/EDKB04GUI.vbproj -v q -nologo
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 1433 edoka.db db/edoka.sql &
trap "kill $!" EXIT
mono src/bin/Debug/net48/EDKB04GUI.exe
