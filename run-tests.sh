#!/bin/bash
# Builds the stand-ins, the program and the tests, then runs the test suite under Mono with Xvfb.
set -e
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj -nologo -v q
export MONO_IOMAP=all LANG=C.UTF-8
xvfb-run -a -s "-screen 0 800x600x24" mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll -noshadow "$@"
