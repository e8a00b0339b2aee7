#!/usr/bin/env bash
# Builds both parts, the stand-ins and the tests, then runs all tests under Mono: the project's own
# tests, and the fixture suite's SmokeTests through EditorWrapper against the stand-ins.
set -eu
cd "$(dirname "$0")"
dotnet build -c Release FenmeRexAndFixtures.slnx
out=bin/Release/net48
status=0
nunit-console -nologo -xml=TestResult.xml tests/FenmeRex.Tests/$out/FenmeRex.Tests.dll \
  tests/TestFixtures.Tests/$out/TestFixtures.Tests.dll || status=1
nunit-console -nologo -xml=TestResult.smoke.xml -include=SmokeTests \
  002_TestFixturesWELLARIXTest/src/$out/TestFixturesWELLARIXTest.dll || status=1
cat TestResult.xml TestResult.smoke.xml | grep -o '<test-results [^>]*' |
  sed -E 's/.* total="([0-9]+)" errors="([0-9]+)" failures="([0-9]+)".*/\1 \2 \3/' |
  { t=0; f=0; while read total errors failures; do t=$((t + total)); f=$((f + errors + failures)); done
    echo "tests: $((t - f)) passed, $f failed"; }
exit $status
