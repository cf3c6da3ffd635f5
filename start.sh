#!/bin/bash
# Starts CALNONO for a manual run: the device stand-ins (stubs/start-standins.sh, which also points
# the port settings at them), then the program with MONO_IOMAP=all and the modem-line shim, through
# a copy of the Mono binary named CALNONO so that the process carries that name. Arguments go to
# the program (e.g. /minimized). Needs the build (dotnet build build.proj) and root.
cd "$(dirname "$0")"
stubs/start-standins.sh &
standins=$!
trap 'kill $standins 2>/dev/null; wait' EXIT INT TERM
sleep 2
[ -x bin/CALNONO ] || cp "$(readlink -f "$(command -v mono)")" bin/CALNONO
MONO_IOMAP=all LD_PRELOAD="$PWD/bin/libttyshim.so" bin/CALNONO bin/CALNONO.exe "$@"
