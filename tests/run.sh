#!/usr/bin/env bash
# Builds every part (the test project references them all) and runs all tests with xunit's console
# runner under Mono and Xvfb. Ends with a line "N passed, N failed"; exits non-zero on a failure.
set -u
cd "$(dirname "$0")/.."
dotnet build tests/Tests.vbproj -nologo -v q || exit 1
xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
  tests/bin/Debug/net48/Tests.dll -parallel none -noshadow -xml tests/bin/results.xml
rc=$?
counts=$(grep -o '<assembly [^>]*' tests/bin/results.xml 2>/dev/null)
echo "$(echo "$counts" | grep -o 'passed="[0-9]*"' | tr -dc 0-9) passed, $(echo "$counts" | grep -o 'failed="[0-9]*"' | tr -dc 0-9) failed"
exit $rc
