#!/usr/bin/env bash
# Builds the add-in, its host stand-in, the example host and the tests, then runs the tests under
# Mono inside a virtual X display (MsgBox, InputBox and the forms need one).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/PPTJingLing.Tests.vbproj
dotnet build example/Example.vbproj
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
MONO_IOMAP=all xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/PPTJingLing.Tests.dll
