#!/bin/bash
# Builds everything (all parts, stand-ins and tests) and runs every test assembly under Mono.
# The tests run with HOME at a new temporary folder (the program writes under $HOME).
# Ends with one line "N passed, N failed" that adds up all test assemblies; exits non-zero on a
# build failure or a failed test. Needs a display for the Windows Forms tests (xvfb-run -a ./test.sh).
set -o pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build build.proj -nologo -v:q || { echo "build failed"; echo "0 passed, 1 failed"; exit 1; }
export LD_PRELOAD="$PWD/bin/libttyshim.so"  # the modem lines of serial ports for the stand-ins (stubs/ttyshim)
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0; status=0
for dll in $(ls tests/*/bin/Debug/net48/*.Tests.dll 2>/dev/null); do
    out=$(cd "$(dirname "$dll")" && HOME="$(mktemp -d)" timeout 1200 mono "$runner" "$(basename "$dll")" -noshadow -parallel none -appdomains denied 2>&1)
    rc=$?
    echo "$out"
    line=$(echo "$out" | grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+" | tail -1)
    if [ -z "$line" ] && echo "$out" | grep -qE "Total: 0$" && [ $rc -eq 0 ]; then continue; fi
    if [ -z "$line" ]; then failed=$((failed+1)); status=1; continue; fi
    t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
    f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/'); s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
    passed=$((passed + t - f - s)); failed=$((failed + f + e))
    [ $rc -ne 0 ] && status=1
done
echo "$passed passed, $failed failed"
[ $failed -eq 0 ] && exit $status || exit 1
