#!/usr/bin/env bash
# Builds the site and the tests, starts the program (start.sh) and runs every test under Mono.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build -nologo -v q App/App.vbproj
dotnet build -nologo -v q tests/Tests.vbproj
./start.sh
RUNNER=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net4*/ | head -1)
set +e
MONO_IOMAP=all mono "$RUNNER/xunit.console.exe" tests/bin/Debug/net48/Tests.dll -noshadow -parallel none "$@" | tee out/logs/tests.log
rc=${PIPESTATUS[0]}
set -e
# The summary line in the plain form: "N passed, N failed".
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' out/logs/tests.log | tail -1 |
  while read -r total errors failed skipped; do echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"; done
exit $rc
