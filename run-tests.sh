#!/usr/bin/env bash
# Installs what is missing (Mono, Xvfb, Xlib's headers for the Windows DLL stand-in, xdotool for a test's
# key press), builds everything and runs the tests under Mono.
set -eu
cd "$(dirname "$0")"
need=""
command -v mono >/dev/null || need="mono-complete"
command -v Xvfb >/dev/null || need="$need xvfb"
command -v xdotool >/dev/null || need="$need xdotool"
[ -e /usr/include/X11/Xlib.h ] || need="$need libx11-dev"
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
# Mono keeps one text caret for all threads, and the widgets' threads can race on it: a rare
# crash of the runtime itself (killed by a signal) or a hang gets the run tried again, twice at most.
for try in 1 2 3; do
    rc=0
    MONO_IOMAP=all timeout 600 mono bin/Tests.exe "$@" || rc=$?
    if [ $rc -lt 124 ]; then exit $rc; fi
    echo "(the Mono runtime stopped with $rc; trying again)"
done
exit $rc
