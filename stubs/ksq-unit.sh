#!/usr/bin/env bash
# Starts the KSQ unit stand-in (a device) on a pseudo-terminal pair: the program sees the
# port /dev/ttyUSB0, the stand-in holds the other end. Needs root for /dev, socat and a build
# (dotnet build at the root). Options go to the stand-in: --typ 1300, --firmware V_3_19,
# --leitungsbruch 2, --firmware-datei FILE (see KsqUnit/Program.vb). Ends with Ctrl+C.
set -eu
hier=$(cd "$(dirname "$0")" && pwd)
port=${KSQ_PORT:-/dev/ttyUSB0}
export MONO_CONFIG=$("$hier/mono-config.sh")
socat pty,raw,echo=0,link="$port" pty,raw,echo=0,link=/tmp/ksq-geraet &
socat_pid=$!
trap 'kill $socat_pid 2>/dev/null' EXIT
for _ in $(seq 50); do [ -e /tmp/ksq-geraet ] && break; sleep 0.1; done
echo "Port $port ready. Start FenviLor with MONO_CONFIG=$MONO_CONFIG"
mono "$hier/KsqUnit/bin/Debug/net48/KsqUnit.exe" --port /tmp/ksq-geraet "$@"
