#!/bin/bash
# Builds the program and its tests, then runs the tests under Mono on a virtual display.
set -e
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/tests/TSSPDA.Tests.vbproj" -nologo -v q -clp:ErrorsOnly
export MONO_IOMAP=all PATH="$here/stubs:$PATH"
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
cd "$here/tests/bin/Debug/net48"
xvfb-run -a mono "$runner" TSSPDA.Tests.dll -noshadow "$@"
