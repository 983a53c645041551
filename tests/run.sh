#!/usr/bin/env bash
# Builds every part, stand-in and test project, then runs each test assembly under Mono inside Xvfb.
# Ends with a line "N passed, N failed"; exits non-zero when the build or a test fails.
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build All.slnx -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0 failed=0 status=0 failures=$(mktemp)
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  # -noreset: libgdiplus's start opens and closes a first connection; a server resetting after it refuses
  # the windows' connection when that comes during the reset (seen on a busy machine).
  out=$(cd "$(dirname "$dll")" && timeout 1200 xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$runner" "$(basename "$dll")" -noshadow 2>&1)
  rc=$?
  echo "$out"
  grep -A3 '\[FAIL\]' <<<"$out" >>"$failures"
  line=$(echo "$out" | grep -E 'Total: [0-9]+' | tail -1)
  total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  bad=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+), Failed: ([0-9]+).*/\1 \2/' | awk '{print $1+$2}')
  skipped=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  if [ -z "$line" ]; then failed=$((failed + 1)); status=1; continue; fi
  passed=$((passed + total - bad - skipped)); failed=$((failed + bad))
  [ "$rc" -ne 0 ] && status=1
done
# Repeated here so that the end of the log names what failed.
[ -s "$failures" ] && { echo "Failed tests:"; cat "$failures"; }
echo "$passed passed, $failed failed"
exit $status
