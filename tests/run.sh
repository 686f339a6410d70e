#!/usr/bin/env bash
# Builds the library, the example and the tests, runs the tests under Mono and prints
# "N passed, F failed". Usage: bash tests/run.sh [xunit.console options, e.g. -class CompanyTests]
set -u
cd "$(dirname "$0")/.."
dotnet build tests/eTimeTrackLiteLibrary.Tests.vbproj -nologo -v q || exit 1
if [ -d example ]; then dotnet build example -nologo -v q || exit 1; fi
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
out=$(mktemp)
# DateFormat.LoadMonths fills a WinForms ComboBox, which needs a display.
x=""; [ -z "${DISPLAY:-}" ] && command -v xvfb-run >/dev/null && x="xvfb-run -a"
MONO_IOMAP=all $x mono "$runner" tests/bin/Debug/net48/eTimeTrackLiteLibrary.Tests.dll -noshadow -parallel none "$@" 2>&1 | tee "$out"
summary=$(grep -Eo 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' "$out" | tail -n 1)
rm -f "$out"
[ -n "$summary" ] || { echo "0 passed, 1 failed"; exit 1; }
read -r total errors failed skipped <<<"$(echo "$summary" | grep -Eo '[0-9]+' | tr '\n' ' ')"
echo "$((total - errors - failed - skipped)) passed, $((failed + errors)) failed"
[ "$total" -gt 0 ] && [ "$failed" -eq 0 ] && [ "$errors" -eq 0 ]
