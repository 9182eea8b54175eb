#!/usr/bin/env bash
# Builds everything and runs the tests under Mono and Xvfb; extra arguments go to the xunit runner.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/BelviRex.Tests/BelviRex.Tests.vbproj -nologo -v q -clp:ErrorsOnly
packages="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')"
MONO_IOMAP=all xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/BelviRex.Tests/bin/Debug/net48/BelviRex.Tests.dll -xml tests/BelviRex.Tests/bin/results.xml "$@"
