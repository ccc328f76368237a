#!/usr/bin/env bash
# Builds the add-in, its host stand-in, the example host and the tests, then runs the tests under
# Mono inside a virtual X display (MsgBox, InputBox and the forms need one).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/PPTJingLing.Tests.vbproj
dotnet build example/Example.vbproj
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
log=$(mktemp)
# stubs/ on the PATH gives VB's Shell the Explorer.exe stand-in.
PATH="$PWD/stubs:$PATH" MONO_IOMAP=all xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/PPTJingLing.Tests.dll | tee "$log"
# The summary as one plain line: "N passed, N failed, N skipped".
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$log" | while read -r total errors failed skipped; do
  echo "$((total - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"
done
