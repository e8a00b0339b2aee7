#!/usr/bin/env bash
# Builds both parts, the stand-ins and the tests, then runs all tests under Mono.
set -eu
cd "$(dirname "$0")"
dotnet build -c Release FenmeRexAndFixtures.slnx
out=bin/Release/net48
status=0
nunit-console -nologo -xml=TestResult.xml tests/FenmeRex.Tests/$out/FenmeRex.Tests.dll \
  tests/TestFixtures.Tests/$out/TestFixtures.Tests.dll || status=1
grep -o '<test-results [^>]*' TestResult.xml | sed -E 's/.* total="([0-9]+)" errors="([0-9]+)" failures="([0-9]+)".*/\1 \2 \3/' |
  { read total errors failures; echo "tests: $((total - errors - failures)) passed, $((errors + failures)) failed"; }
exit $status
