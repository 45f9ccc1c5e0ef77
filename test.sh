#!/usr/bin/env bash
# Builds everything and runs the tests under Xvfb on a Swiss German desktop.
set -euo pipefail
cd "$(dirname "$0")"
export LANG=de_CH.UTF-8 MONO_IOMAP=all DOTNET_CLI_UI_LANGUAGE=en
xvfb-run -a dotnet test tests/EDKB04GUI.Tests
