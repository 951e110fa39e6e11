#!/usr/bin/env bash
# Builds the program, the stand-ins and the tests, and runs all tests under Mono.
# Prints the closing line "N passed, N failed" from the xunit console runner's totals.
set -uo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all LANG=de_DE.UTF-8
dotnet build tests/BPBackup2SQL.Tests.vbproj -c Release -nologo -v q || exit 1
runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
log=$(mktemp)
out=tests/bin/Release/net48
mono "$runner" "$out/BPBackup2SQL.Tests.exe" -parallel none -noshadow -noappdomain "$@" 2>&1 | tee "$log"
status=${PIPESTATUS[0]}
total=$(grep -E "Total: [0-9]+" "$log" | tail -1)
if [ -z "$total" ]; then echo "0 passed, 1 failed"; exit 1; fi
t=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$total")
e=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$total")
f=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$total")
s=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$total")
echo "$((t - f - s)) passed, $((f + e)) failed"
exit $status
