#!/usr/bin/env bash
# Builds the whole solution and runs every test assembly under Mono and Xvfb; ends with one line
# "N passed, N failed" for all of them. Exits non-zero when the build or a test fails.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build GeodesiX.slnx -v q -nologo || exit 1
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0; status=0
for dll in $(ls */tests/bin/Debug/net48/*.Tests.dll 2>/dev/null); do
  xml=$(mktemp)
  xvfb-run -a mono "$runner" "$dll" -noappdomain -xml "$xml" || status=1
  p=$(grep -o 'passed="[0-9]*"' "$xml" | head -1 | grep -o '[0-9]*')
  f=$(grep -o 'failed="[0-9]*"' "$xml" | head -1 | grep -o '[0-9]*')
  if [ -z "$p" ]; then status=1; fi
  passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
  rm -f "$xml"
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] || status=1
exit $status
