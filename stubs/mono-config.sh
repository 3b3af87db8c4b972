#!/usr/bin/env bash
# Writes a copy of Mono's config in which opening a serial port on a pseudo-terminal works
# (Mono's SerialPort.Open sets DTR and RTS, which a pty refuses), and prints its path.
# Start FenviLor, the KSQ unit stand-in and the tests with MONO_CONFIG set to it.
set -eu
ziel=${1:-/tmp/fenvilor-mono.config}
sed 's#^\(\s*\)\(<dllmap dll="MonoPosixHelper" target=\)#\1<dllmap dll="MonoPosixHelper" os="!windows"><dllentry dll="libc.so.6" name="set_signal" target="sched_yield"/></dllmap>\n\1\2#' /etc/mono/config > "$ziel"
echo "$ziel"
