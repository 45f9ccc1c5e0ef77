#!/usr/bin/env bash
# Builds the program and starts it under Mono with its stand-ins (DISPLAY must name an X server).
set -euo pipefail
cd "$(dirname "$0")"
export LANG=de_CH.UTF-8 MONO_IOMAP=all
dotnet build src/EDKB04GUI.vbproj -v q -nologo
exec mono src/bin/Debug/net48/EDKB04GUI.exe
