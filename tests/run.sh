#!/bin/bash
# Builds the program and its tests, starts the stand-ins (stubs/start.sh), and runs every test
# under Xvfb with xunit's console runner on Mono. Ends with a line "N passed, N failed".
# Extra arguments go to the runner (e.g. -class EvteNia.Tests.StartTests).
set -o pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
cd "$root" || exit 1
source stubs/start.sh "" >/dev/null || exit 1
dotnet build tests/EvteNia.Tests/EvteNia.Tests.vbproj 2>&1 | grep -E " error |Error\(s\)|Warn" | sort -u
[ "${PIPESTATUS[0]}" = 0 ] || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
out=$(mktemp)
xvfb-run -a -s "-screen 0 1400x900x24" mono "$runner" tests/EvteNia.Tests/bin/Debug/net48/EvteNia.Tests.dll -noshadow -parallel none "$@" 2>&1 | tee "$out"
status=${PIPESTATUS[0]}
total=$(grep -oE 'Total: [0-9]+' "$out" | tail -1 | grep -oE '[0-9]+')
failed=$(grep -oE 'Failed: [0-9]+' "$out" | tail -1 | grep -oE '[0-9]+')
rm -f "$out"
[ -n "$total" ] || { echo "0 passed, 1 failed"; exit 1; }
echo "$((total - failed)) passed, $failed failed"
exit $status
