#!/usr/bin/env bash
# Installs what is missing (Mono, Xvfb), builds everything and runs the tests under Mono.
set -eu
cd "$(dirname "$0")"
need=""
command -v mono >/dev/null || need="mono-complete"
command -v Xvfb >/dev/null || need="$need xvfb"
if [ -n "$need" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
dotnet build tests/Tests.vbproj -nologo -v q
if [ -z "${DISPLAY:-}" ]; then
    Xvfb :98 -screen 0 1280x1024x24 -nolisten tcp -noreset >/dev/null 2>&1 &
    XPID=$!
    trap 'kill $XPID' EXIT
    while [ ! -e /tmp/.X11-unix/X98 ]; do sleep 0.2; done
    export DISPLAY=:98
fi
MONO_IOMAP=all mono bin/Tests.exe "$@"
