#!/usr/bin/env bash
# Builds the plug-in, the AutoCAD stand-in with its host and the tests, then runs all tests under
# Mono and Xvfb with xunit's console runner.
set -eo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/TORTERIO.Tests -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
set +e
xvfb-run -a mono "$runner" tests/TORTERIO.Tests/bin/Debug/net48/TORTERIO.Tests.dll -parallel none -noshadow | tee /tmp/torterio-tests.log
rc=${PIPESTATUS[0]}
set -e
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' /tmp/torterio-tests.log |
  while read -r total errors failed skipped; do
    echo "tests: $((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
  done
exit "$rc"
