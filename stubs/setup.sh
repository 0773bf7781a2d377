# Sourced by start.sh, test.sh and stubs/logger.sh: installs what is missing, builds the native
# stand-ins and the program with its launcher, and sets the environment that joins them.
stubs=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
out=$stubs/bin
missing=""
command -v mono >/dev/null || missing="$missing mono-complete"
command -v Xvfb >/dev/null || missing="$missing xvfb"
command -v socat >/dev/null || missing="$missing socat"
command -v gcc >/dev/null || missing="$missing gcc"
if [ -n "$missing" ]; then
  apt-get update && apt-get install -y $missing || return 1
fi
mkdir -p "$out"
for lib in kernel32 winmm cp210x; do
  gcc -O2 -shared -fPIC -o "$out/lib$lib.so" "$stubs/native/$lib.c" || return 1
done
# Mono cannot load these Windows DLLs: a copy of its config maps them to the stand-ins.
sed "s|</configuration>|<dllmap dll=\"i:kernel32.dll\" target=\"$out/libkernel32.so\"/><dllmap dll=\"i:winmm.dll\" target=\"$out/libwinmm.so\"/><dllmap dll=\"i:cp210x.dll\" target=\"$out/libcp210x.so\"/></configuration>|" /etc/mono/config > "$out/mono.config"
export MONO_ENV_OPTIONS="--config $out/mono.config"
# Where the ML2 stand-in plugs in: the CP210x device list and Mono's HKEY_LOCAL_MACHINE.
export LOGPLOT_STATE=${LOGPLOT_STATE:-/tmp/logplot}
export CP210X_DEVICES=$LOGPLOT_STATE/cp210x-devices
export MONO_REGISTRY_PATH=$LOGPLOT_STATE/registry
mkdir -p "$MONO_REGISTRY_PATH"
