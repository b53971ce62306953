#!/usr/bin/env bash
# Builds everything and runs all the tests under Xvfb, with the pty shim (stubs/ptyshim) preloaded
# so that Mono's SerialPort can use the tests' pseudo-terminal serial lines.
set -euo pipefail
cd "$(dirname "$0")/.."
mkdir -p bin
gcc -shared -fPIC -o bin/ptyshim.so stubs/ptyshim/ptyshim.c -ldl
LD_PRELOAD="$PWD/bin/ptyshim.so" xvfb-run -a dotnet test Emu4sw1.slnx "$@"
