#!/bin/bash
# On a clean checkout: installs what is missing, builds, starts the site on a fresh database,
# runs every test, and stops the site.
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
bash "$ROOT/scripts/setup.sh"
BV_RESET=1 bash "$ROOT/scripts/start.sh"
set +e
export MONO_IOMAP=all
dotnet test "$ROOT/tests/BrisaVia.Tests" 2>&1 | tee "$ROOT/run/test.log"
STATUS=${PIPESTATUS[0]}
bash "$ROOT/scripts/stop.sh"
# The plain closing line: N passed, N failed.
grep -Eo "Failed: +[0-9]+, Passed: +[0-9]+" "$ROOT/run/test.log" | tail -1 | sed -E 's/Failed: +([0-9]+), Passed: +([0-9]+)/\2 passed, \1 failed/'
exit $STATUS
