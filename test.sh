#!/usr/bin/env bash
# Builds every part and runs the tests under Mono (a display from Xvfb for the windows).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build GPRSystem.slnx
xvfb-run -a mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll | tee /tmp/xunit.out
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/echo "$((\1 - \2 - \3 - \4)) passed, $((\2 + \3)) failed, \4 skipped"/p' /tmp/xunit.out | bash
