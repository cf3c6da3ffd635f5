#!/bin/bash
# Starts the device stand-ins of stubs/ on pseudo-terminals for a manual run of the program, points
# the program's port settings at them, and stops them on exit (Ctrl-C). Each link is a
# /dev/ttyUSB<n> name, which Mono's SerialPort.GetPortNames() lists:
#   EFA controller (stubs/EfaDevice)  /dev/ttyUSB90  -> EFA,ComPortString (and the EFA enabled)
#   Delta T heater controller (stubs/DeltaTDevice)  /dev/ttyUSB91  -> DeltaTHeaterDriver,ComPortString
#     (and the Delta T enabled)
#   Sitech controller (stubs/SitechDevice)  /dev/ttyUSB92  -> SITECH,ComPortString (used once the
#     settings switch the Sitech from its simulator to hardware)
# and the mount program's HTTP server (stubs/Pwi4Server) on 127.0.0.1:8220, for derotation,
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
setting System EnabledControllers_DeltaTHeater True
setting DeltaTHeaterDriver ComPortString /dev/ttyUSB91
setting SITECH ComPortString /dev/ttyUSB92
start /dev/ttyUSB90 stubs/EfaDevice/bin/Debug/net48/EfaDevice.exe "$@"
start /dev/ttyUSB91 stubs/DeltaTDevice/bin/Debug/net48/DeltaTDevice.exe
start /dev/ttyUSB92 stubs/SitechDevice/bin/Debug/net48/SitechDevice.exe
mono stubs/Pwi4Server/bin/Debug/net48/Pwi4Server.exe &
pids+=($!)
wait
