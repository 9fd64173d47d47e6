#!/usr/bin/env bash
# Builds the program when it isn't built and starts it under Mono. With no display set it starts
# Xvfb, Debian's openbox as the window manager (the dialogs get title bars and close boxes) and
# trayer as the system tray (on :99), so the tray icon shows and its menu opens on a right-click.
set -eu
cd "$(dirname "$0")"
need=""
command -v mono >/dev/null || need="mono-complete"
command -v Xvfb >/dev/null || need="$need xvfb"
command -v openbox >/dev/null || need="$need openbox"
command -v trayer >/dev/null || need="$need trayer"
[ -e /usr/include/X11/Xlib.h ] || need="$need libx11-dev"
if [ -n "$need" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi
[ -f bin/Evrevo.exe ] || dotnet build EvrevoControls/src/EvrevoControls.vbproj -nologo -v q
if [ -z "${DISPLAY:-}" ]; then
    Xvfb :99 -screen 0 1280x1024x24 -nolisten tcp -noreset >/dev/null 2>&1 &
    while [ ! -e /tmp/.X11-unix/X99 ]; do sleep 0.2; done
    export DISPLAY=:99
    openbox >/dev/null 2>&1 &
    trayer --edge top --align right --widthtype request --height 24 >/dev/null 2>&1 &
fi
MONO_IOMAP=all exec mono bin/Evrevo.exe
