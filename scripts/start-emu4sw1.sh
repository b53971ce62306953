#!/usr/bin/env bash
# Builds both programs into bin/ and starts Emu4sw1 there, with bin/ as the current directory,
# on the display in $DISPLAY (under Xvfb where there is none), with the terminal stand-in on the
# serial line COM1 (scripts/serial-line.sh).
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build Emu4sw1.slnx -v q -nologo
source scripts/serial-line.sh
cd bin
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
    mono Emu4sw1.exe
else
    xvfb-run -a mono Emu4sw1.exe
fi
