#!/usr/bin/env bash
# Builds the four programs, the driver stand-in in stubs/ and the tests, then runs the tests
# under mono. The forms need a display: run it as `xvfb-run -a ./test.sh` or with DISPLAY set.
# The last line is `N passed, N failed`; the exit code is non-zero when a build or test fails.
set -u
cd "$(dirname "$0")"
tests="tests/ArbWav.Tests/ArbWav.Tests.vbproj tests/Programs.Tests/Programs.Tests.csproj"
for project in $tests; do
  dotnet build "$project" -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
done
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
passed=0 failed=0
for project in $tests; do
  name=$(basename "$project"); name=${name%.*}
  output=$(mono "$runner" "$(dirname "$project")/bin/Debug/net48/$name.dll" -noappdomain -parallel none 2>&1)
  echo "$output" >&2
  summary=$(echo "$output" | grep -o "Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*")
  if [ -z "$summary" ]; then failed=$((failed + 1)); continue; fi
  read -r total errors fails skipped <<<"$(echo "$summary" | tr -dc '0-9 ' | tr -s ' ')"
  passed=$((passed + total - errors - fails - skipped))
  failed=$((failed + errors + fails))
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
