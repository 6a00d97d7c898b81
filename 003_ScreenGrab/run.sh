#!/usr/bin/env bash
# Starts ScreenGrab under Mono. Mono names another program's process after its runtime binary, so
# the program runs from a copy of the runtime named ScreenGrab: Main's one-copy check then finds a
# running copy by its name, as it does on Windows.
set -e
cd "$(dirname "$0")/src/bin/Debug"
[ -x ScreenGrab ] || cp "$(readlink -f "$(command -v mono)")" ScreenGrab
MONO_IOMAP=all exec ./ScreenGrab ScreenGrab.exe "$@"
