#!/usr/bin/env bash
# Builds and starts the program with the stand-ins of stubs/ (Xvfb on :91 when there is no DISPLAY).
cd "$(dirname "$0")" || exit 1
source stubs/setup.sh || exit 1
dotnet build stubs/SerialLauncher -o stubs/bin/app -v q -nologo || exit 1
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :91 -screen 0 1024x768x24 >/dev/null 2>&1 &
  export DISPLAY=:91
  sleep 1
fi
exec mono stubs/bin/app/SerialLauncher.exe "$@"
