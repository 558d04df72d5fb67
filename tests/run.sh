#!/usr/bin/env bash
# Builds the library and runs every test under Mono and Xvfb on a fresh local database.
# Ends with the line "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
bash tools/setup.sh || exit 1
dotnet build tests/Tests.vbproj -nologo -v:q || exit 1
# The runner sits beside the tests, so that the application folder the library uses is the tests' own.
cp -n ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/* tests/bin/Debug/net48/
export LANG=it_IT.UTF-8 MONO_IOMAP=all PATH="$PWD/stubs:$PATH"
out=$(mktemp)
(cd tests/bin/Debug/net48 && xvfb-run -a mono xunit.console.exe Tests.dll -noshadow -noappdomain) 2>&1 | grep -v "Gtk-WARNING\|fallback 'C' locale" | tee "$out"
summary=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+" "$out" | tail -1)
total=$(sed -E 's/.*Total: ([0-9]+).*/\1/' <<<"$summary")
errors=$(sed -E 's/.*Errors: ([0-9]+).*/\1/' <<<"$summary")
failed=$(sed -E 's/.*Failed: ([0-9]+).*/\1/' <<<"$summary")
skipped=$(sed -E 's/.*Skipped: ([0-9]+).*/\1/' <<<"$summary")
rm -f "$out"
if [ -z "$summary" ]; then echo "0 passed, 1 failed"; exit 1; fi
echo "$((total - failed - skipped)) passed, $((failed + errors)) failed"
[ "$((failed + errors))" -eq 0 ] && [ "$total" -gt 0 ]
