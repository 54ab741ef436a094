#!/bin/bash
# Builds everything and runs every test project under Mono, with the database (scripts/db.sh)
# started for the run and stopped after it. Ends with a plain "N passed, N failed" line.
#   bash scripts/test.sh
top=$(cd "$(dirname "$0")/.." && pwd)
run=${SAMM_RUN:-/tmp/samm-run}
mkdir -p "$run"
bash "$top/scripts/db.sh" start || exit 1
trap 'bash "$top/scripts/db.sh" stop' EXIT
passed=0; failed=0; status=0
for project in "$top"/tests/*/*.csproj "$top"/tests/*/*.vbproj; do
  [ -f "$project" ] || continue
  log="$run/test-$(basename "$project").log"
  MONO_IOMAP=all dotnet test "$project" -nologo 2>&1 | tee "$log" | grep -E "^\s*(Failed|Passed|Skipped) |error|Failed!|Passed!" 
  [ "${PIPESTATUS[0]}" = 0 ] || status=1
  p=$(grep -oE "Passed: +[0-9]+" "$log" | grep -oE "[0-9]+" | tail -1)
  f=$(grep -oE "Failed: +[0-9]+" "$log" | grep -oE "[0-9]+" | tail -1)
  [ -n "$p$f" ] || { status=1; f=1; echo "no test result from $project"; }
  passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
done
echo "$passed passed, $failed failed"
exit $status
