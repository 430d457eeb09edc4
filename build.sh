#!/usr/bin/env bash
# Builds every part (MetaX.slnx) and runs every test project under Mono with xunit's console runner.
# Tests that open windows need a display: without one they run under xvfb-run.
set -uo pipefail
set -e
cd "$(dirname "$0")"
dotnet build MetaX.slnx -c Release -nologo -v q
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
export MONO_IOMAP=all
status=0
log=$(mktemp)
for dll in tests/*/bin/Release/net48/*Tests.dll; do
    # MetaX's tests get a HOME of their own: Mono keeps the registry there, the program My Documents.
    home=$HOME; case $dll in */MetaXTests.dll) home=$(mktemp -d) ;; esac
    if [ -n "${DISPLAY:-}" ]; then
        HOME=$home mono "$runner" "$dll" -noshadow | tee -a "$log" || status=1
    else
        HOME=$home xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" "$dll" -noshadow | tee -a "$log" || status=1
    fi
    [ "$home" = "$HOME" ] || rm -rf "$home"
done
# One closing line for all test projects: "N passed, N failed".
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$log" |
    awk '{t+=$1; f+=$2+$3; s+=$4} END {printf "%d passed, %d failed, %d skipped\n", t-f-s, f, s}'
rm -f "$log"
exit $status
