#!/usr/bin/env bash
# Installs what is missing, builds, and runs the tests under Mono and Xvfb with the stand-ins of
# stubs/, in a state folder (registry, CP210x device list) of their own.
cd "$(dirname "$0")" || exit 1
export LOGPLOT_STATE=$(mktemp -d)
source stubs/setup.sh || exit 1
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :92 -screen 0 1024x768x24 >/dev/null 2>&1 &
  xvfb=$!
  export DISPLAY=:92
  sleep 1
fi
dotnet build tests -v q -nologo || exit 1
HOME=$LOGPLOT_STATE dotnet test tests --no-build -nologo
status=$?
[ -n "${xvfb:-}" ] && kill $xvfb
exit $status
