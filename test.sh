#!/usr/bin/env bash
# Builds the MIDI device stand-in, Squid, TestMML and their tests, then runs every test under Mono
# with a virtual display.
set -euo pipefail
cd "$(dirname "$0")"
cc -shared -fPIC -o stubs/libwinmm.so stubs/winmm.c
dotnet build 001_Squid/tests
dotnet build 002_TestMML/tests
runner="$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
LD_LIBRARY_PATH="$PWD/stubs" xvfb-run -a mono "$runner" 001_Squid/tests/bin/Debug/net48/Squid.Tests.dll 002_TestMML/tests/bin/Debug/net48/TestMML.Tests.dll -parallel none
