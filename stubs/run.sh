#!/usr/bin/env bash
# Runs a .NET program under Mono with the stand-in for the Windows DLLs and the device (stubs/out),
# on a headless X display (Xvfb, with openbox so that message boxes take keys) when none is set.
set -e
out="$(cd "$(dirname "$0")" && pwd)/out"
run='LD_LIBRARY_PATH="$0${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}" LD_PRELOAD="$0/libwinapi.so" exec mono "$@"'
if [ -n "${DISPLAY:-}" ]; then
  exec bash -c "$run" "$out" "$@"
fi
exec xvfb-run -a -s "-screen 0 1024x768x24" bash -c "openbox >/dev/null 2>&1 & sleep 1; $run" "$out" "$@"
