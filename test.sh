#!/usr/bin/env bash
# Builds every project, then runs the tests under Mono on a virtual display, one at a time.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build example/Example.vbproj
dotnet build tests/Tests.vbproj
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
timeout 600 xvfb-run -a mono "$runner" tests/bin/Debug/net48/Tests.dll -parallel none
