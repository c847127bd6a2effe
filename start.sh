#!/usr/bin/env bash
# Starts the updater against the stand-ins of stubs/: the update server on 127.0.0.1 (reached through
# http_proxy) and an install folder whose Fakturiranje.exe is the host stand-in. Arguments are handed
# on to the updater: 1 starts the download and install at once.
set -e
cd "$(dirname "$0")"
for p in src stubs/UpdateServer stubs/HostStandIn; do dotnet build -nologo -v q "$p" >/dev/null; done
run=$PWD/run port=${UPDATE_PORT:-8765} standin=stubs/HostStandIn/bin/Debug/net48/HostStandIn.exe
rm -rf "$run" && mkdir -p "$run/server/Instalacije" "$run/install"
echo 1.0.0.1 >"$run/server/Instalacije/Verzija.txt"
cp "$standin" "$run/server/Instalacije/FaktureUpdate.exe"
echo '<html><body><h1>Novo u nadogradnji 1.0.0.1</h1></body></html>' >"$run/server/Razvoj.htm"
cp "$standin" "$run/install/Fakturiranje.exe"
# the registry values that the invoicing program's setup writes, in Mono's registry
reg=/etc/mono/registry/LocalMachine/software/drabera/fakturiranje
mkdir -p "$reg/path" "$reg/version"
printf '<values>\n<value name="Path"\ntype="string">%s</value>\n</values>\n' "$run/install" >"$reg/path/values.xml"
printf '<values>\n<value name="Version"\ntype="string">1.0.0.0</value>\n</values>\n' >"$reg/version/values.xml"
mono stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe "$run/server" "$port" &
server=$!
trap 'kill $server 2>/dev/null' EXIT INT TERM
[ -n "$DISPLAY" ] || exec_x="xvfb-run -a"
MONO_IOMAP=all http_proxy=http://127.0.0.1:$port/ $exec_x mono src/bin/Debug/net48/Updater.exe "$@"
echo "The stand-ins recorded (run/install/ran.log):"
cat "$run/install/ran.log" 2>/dev/null || echo "(nothing)"
