#!/usr/bin/env bash
# Builds FenviLor, its stand-ins and tests, then runs the tests under Xvfb. The tests open a
# pseudo-terminal as /dev/ttyUSB9 (root), so they need the Mono config from stubs/mono-config.sh.
set -eu
cd "$(dirname "$0")/.."
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
export MONO_CONFIG=$(stubs/mono-config.sh)
dotnet build FenviLor.slnx
xvfb-run -a -s "-screen 0 1600x1200x24" dotnet test tests/DorreZa.Tests --no-build
