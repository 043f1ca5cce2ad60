#!/usr/bin/env bash
# Builds the three parts, the stand-ins of stubs/ and the tests, then runs every test under Mono,
# in a virtual X display (Xvfb) when there is no display.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build CutToKey.sln -c Release
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
tests=tests/CutToKey.Tests/bin/Release/net48/CutToKey.Tests.dll
if [ -n "${DISPLAY:-}" ]; then
    mono "$runner" "$tests" -noshadow
else
    xvfb-run -a mono "$runner" "$tests" -noshadow
fi
