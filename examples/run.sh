#!/usr/bin/env bash
# Starts the example on the local database: bash examples/run.sh TABLE (run tools/setup.sh once first).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build Example.vbproj -nologo -v:q >/dev/null
export LANG=${LANG:-it_IT.UTF-8} MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then exec xvfb-run -a mono bin/Debug/net48/Example.exe "$@"; fi
exec mono bin/Debug/net48/Example.exe "$@"
