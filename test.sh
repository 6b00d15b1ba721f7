#!/usr/bin/env bash
# Builds the program, the stand-in in stubs/ and the tests, then runs the tests under Mono.
set -e
here="$(cd "$(dirname "$0")" && pwd)"
make -s -C "$here/stubs"
dotnet build "$here/tests" -v q -nologo
exec "$here/stubs/run.sh" "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  "$here/tests/bin/Debug/net48/UsbMouseKeyPcSoftware.Tests.dll"
