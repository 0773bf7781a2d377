#!/usr/bin/env bash
# Stand-in for the ML1 and ML2 loggers (devices). It gives the program a serial port, /dev/ttyUSB<N>
# through socat, and sends the lines of FILE on it, one per interval, until the file ends; an empty
# line sends nothing for one interval. ML1 lines end in CR LF, ML2 lines in LF alone. With --ml2 it also plugs in as an ML2 on its
# CP210x bridge: a device line "MiniLog2 ..." with a serial number in the CP210x stand-in's list and
# that serial number's PortName in Mono's registry (HKEY_LOCAL_MACHINE), and unplugs at the end.
# Run it as root, with the LOGPLOT_STATE of the program (default /tmp/logplot).
# Usage: stubs/logger.sh [--ml2] [--port N] [--interval SECONDS] FILE
set -u
ml2=0 n=7 interval=0.5 eol=$'\r\n'
while [ $# -gt 1 ]; do
  case "$1" in
    --ml2) ml2=1 eol=$'\n'; shift ;;
    --port) n=$2; shift 2 ;;
    --interval) interval=$2; shift 2 ;;
    *) break ;;
  esac
done
file=${1:?usage: stubs/logger.sh [--ml2] [--port N] [--interval SECONDS] FILE}
state=${LOGPLOT_STATE:-/tmp/logplot}
port=/dev/ttyUSB$n feed=$state/feed$n serial=SN_ML2STANDIN$n
devices=$state/cp210x-devices
key="$state/registry/LocalMachine/system/currentcontrolset/enum/usb/vid_10c4&pid_83e3/${serial,,}"
mkdir -p "$state"
socat pty,link="$port",raw,echo=0 pty,link="$feed",raw,echo=0 &
socat_pid=$!
unplug() {
  if [ $ml2 = 1 ]; then
    [ -f "$devices" ] && sed -i "/\t$serial\$/d" "$devices"
    rm -rf "$key"
  fi
  kill $socat_pid 2>/dev/null
}
trap 'unplug; exit' INT TERM
for _ in $(seq 50); do [ -e "$feed" ] && [ -e "$port" ] && break; sleep 0.1; done
exec 3>"$feed"
if [ $ml2 = 1 ]; then
  mkdir -p "$key/device parameters"
  printf '<values><value name="PortName" type="string">%s</value></values>\n' "$port" > "$key/device parameters/values.xml"
  printf 'MiniLog2 (stand-in)\t%s\n' "$serial" >> "$devices"
fi
echo "logger on $port" >&2
while IFS= read -r line || [ -n "$line" ]; do
  line=${line%$'\r'}
  [ -n "$line" ] && printf '%s%s' "$line" "$eol" >&3
  sleep "$interval"
done < "$file"
exec 3>&-
unplug
