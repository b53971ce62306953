# Sourced by the start scripts from the repository's root, after the build: lays the serial line
# in bin/ (a pseudo-terminal pair made by socat: bin/COM1 for the programs, bin/TerminalLine for
# the terminal stand-in), starts the stand-in (stubs/TerminalStandIn) with the register file in
# $REGISTERS (default: the sample bin/registers.txt), builds the shim (stubs/ptyshim) that lets
# Mono's SerialPort use the pseudo-terminal, and ends socat and the stand-in when the script ends.
gcc -shared -fPIC -o bin/ptyshim.so stubs/ptyshim/ptyshim.c -ldl
rm -f bin/COM1 bin/TerminalLine
socat pty,link=bin/COM1,raw,echo=0 pty,link=bin/TerminalLine,raw,echo=0 &
SOCAT_PID=$!
trap 'kill $STANDIN_PID $SOCAT_PID 2>/dev/null' EXIT
while [ ! -e bin/COM1 ] || [ ! -e bin/TerminalLine ]; do sleep 0.1; done
mono bin/TerminalStandIn.exe bin/TerminalLine "${REGISTERS:-bin/registers.txt}" &
STANDIN_PID=$!
export LD_PRELOAD="$PWD/bin/ptyshim.so"
