#!/bin/bash
# Starts the device stand-ins of stubs/ on pseudo-terminals for a manual run of the program, points
# the program's port settings at them, and stops them on exit (Ctrl-C). Each link is a
# /dev/ttyUSB<n> name, which Mono's SerialPort.GetPortNames() lists:
#   EFA controller (stubs/EfaDevice)  /dev/ttyUSB90  -> EFA,ComPortString (and the EFA enabled)
# in $HOME/ZenbeTro Instruments/CALNONO/Config/Config.txt. Arguments go to the EFA stand-in (its
# temperatures: primary ambient secondary). The program itself runs with the modem-line shim:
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
config="$HOME/ZenbeTro Instruments/CALNONO/Config/Config.txt"
setting() {  # section, key, value: replaces that line of the config file, or adds it
    mkdir -p "$(dirname "$config")" && touch "$config"
    { grep -v "^$1,$2," "$config"; echo "$1,$2,$3"; } > "$config.new" && mv "$config.new" "$config"
}
setting System EnabledControllers_EFA True
setting EFA ComPortString /dev/ttyUSB90
start /dev/ttyUSB90 stubs/EfaDevice/bin/Debug/net48/EfaDevice.exe "$@"
wait
