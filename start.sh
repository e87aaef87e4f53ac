#!/usr/bin/env bash
# Builds and starts the program under Mono. Where there is no desktop (no DISPLAY), it runs on a
# display of its own (Xvfb, :20) with a system tray (trayer) for its tray icon and menu.
set -euo pipefail
cd "$(dirname "$0")"

dotnet build 001_SyraRix/src/SyraRix.vbproj -nologo -v q

if [ -z "${DISPLAY:-}" ]; then
    Xvfb :20 -screen 0 1280x1024x24 -nolisten tcp >/dev/null 2>&1 &
    xvfb=$!
    trap 'kill $xvfb 2>/dev/null || true' EXIT
    export DISPLAY=:20
    sleep 1
    trayer --edge top --align left --widthtype pixel --width 100 --heighttype pixel --height 24 >/dev/null 2>&1 &
fi

# Where there is no sound card, ALSA's null device is the default one (stubs/alsa): Mono's player
# would otherwise find no device and spin a core after each beep.
if ! grep -qs '^ *[0-9]' /proc/asound/cards; then
    export ALSA_CONFIG_PATH=/usr/share/alsa/alsa.conf:$PWD/stubs/alsa/null.conf
fi

# Paths in the settings use backslashes; a serial line may be a pty pair (stubs/modemlines).
export MONO_IOMAP=all LD_PRELOAD=$PWD/stubs/modemlines/libmodemlines.so
mono 001_SyraRix/src/bin/Debug/net48/SyraRix.exe
