#!/bin/bash
# Builds, starts the site with its stand-ins, runs the tests against it, stops it and prints
# "N passed, N failed". Exits non-zero when a test fails.
set -uo pipefail
cd "$(dirname "$0")/.."
bash tools/build.sh || exit 1
dotnet build tests/App.Tests.vbproj -nologo -v q -o run/tests || exit 1
bash tools/start.sh || exit 1
mono "$HOME/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe" run/tests/App.Tests.dll \
  --noresult --work=run | tee run/tests.log
status=${PIPESTATUS[0]}
bash tools/stop.sh
summary=$(grep -m1 "Test Count:" run/tests.log)
passed=$(echo "$summary" | sed -n 's/.*Passed: \([0-9]*\).*/\1/p')
failed=$(echo "$summary" | sed -n 's/.*Failed: \([0-9]*\).*/\1/p')
echo "${passed:-0} passed, ${failed:-0} failed"
[ "$status" -eq 0 ] && [ -n "$summary" ]
