#!/usr/bin/env bash
# Builds both programs into bin/ and runs DataLogging once, as the task scheduler would: bin/ as
# the current directory, ComSpec pointing at the command interpreter stand-in
# (stubs/CommandStandIn, which keeps the tasks in bin/SchTasks.txt), the terminal stand-in on the
# serial line COM1 (scripts/serial-line.sh) and an X display for Application.DoEvents (under
# Xvfb where $DISPLAY is empty).
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build Emu4sw1.slnx -v q -nologo
source scripts/serial-line.sh
cd bin
export ComSpec="$PWD/CommandStandIn.exe"
if [ -n "${DISPLAY:-}" ]; then
    mono DataLogging.exe
else
    xvfb-run -a mono DataLogging.exe
fi
