#!/usr/bin/env bash
# Builds what is missing, then starts the program under Mono with the stand-in for Windows and the
# device. An argument (a folder holding IniFileBack.txt, or a .txt command file to send) is passed
# on as a user would give it.
set -e
here="$(cd "$(dirname "$0")" && pwd)"
make -s -C "$here/stubs"
dotnet build "$here/src" -v q -nologo > /dev/null
exec "$here/stubs/run.sh" "$here/src/bin/Debug/net48/UsbMouseKeyPcSoftware.exe" "$@"
