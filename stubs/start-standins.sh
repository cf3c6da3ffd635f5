#!/bin/bash
# Starts the device stand-ins of stubs/ on pseudo-terminals for a manual run of the program, and
# stops them on exit (Ctrl-C). Each link is a /dev/ttyUSB<n> name, which Mono's
# SerialPort.GetPortNames() lists; point the program's port setting at it:
#   EFA controller (stubs/EfaDevice)  /dev/ttyUSB90  -> Config.EFA.ComPortString (FormConfig, or
#   the line "EFA,ComPortString,/dev/ttyUSB90" of the config file)
# The program itself then runs with LD_PRELOAD=bin/libttyshim.so (stubs/ttyshim), e.g.
#   MONO_IOMAP=all LD_PRELOAD=$PWD/bin/libttyshim.so mono bin/CALNONO.exe
# Needs the build (dotnet build build.proj) and root, for the links in /dev.
cd "$(dirname "$0")/.."
pids=()
trap 'kill "${pids[@]}" 2>/dev/null; wait' EXIT INT TERM
start() {  # link, stand-in exe, its arguments
    local cmd="mono $PWD/$2 ${*:3}"
    socat PTY,link="$1",raw,echo=0 "EXEC:${cmd% }" &
    pids+=($!)
    echo "$1: $2 ${*:3}"
}
start /dev/ttyUSB90 stubs/EfaDevice/bin/Debug/net48/EfaDevice.exe "$@"
wait
