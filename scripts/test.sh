#!/usr/bin/env bash
# Builds everything and runs all the tests on the display in $DISPLAY (on an Xvfb started here
# where there is none), with the pty shim (stubs/ptyshim) preloaded so that Mono's SerialPort can
# use the tests' pseudo-terminal serial lines.
set -euo pipefail
cd "$(dirname "$0")/.."
mkdir -p bin
gcc -shared -fPIC -o bin/ptyshim.so stubs/ptyshim/ptyshim.c -ldl
if [ -z "${DISPLAY:-}" ]; then
    n=99
    while [ -e /tmp/.X$n-lock ]; do n=$((n + 1)); done
    Xvfb :$n -screen 0 1280x1024x24 -nolisten tcp &
    trap "kill $! 2>/dev/null" EXIT
    while [ ! -e /tmp/.X11-unix/X$n ]; do sleep 0.1; done
    export DISPLAY=:$n
fi
LD_PRELOAD="$PWD/bin/ptyshim.so" dotnet test Emu4sw1.slnx "$@"
