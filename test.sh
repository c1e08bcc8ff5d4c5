#!/bin/bash
# Starts the program, then builds and runs the tests against it
set -e
cd "$(dirname "$0")"
bash start.sh
dotnet build tests/Tests.vbproj -v q -nologo
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/Tests.dll -parallel none
