#!/usr/bin/env bash
# Builds everything and runs the tests (needs Mono and a display, e.g. Xvfb).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/VixenGridEditor.Tests.vbproj -nologo -v q
runner=$(find "$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: //')xunit.runner.console/2.9.3/tools/net472" -name xunit.console.exe)
mono "$runner" tests/bin/Debug/net48/VixenGridEditor.Tests.dll -noshadow "$@"
