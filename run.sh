#!/bin/bash
# ./run.sh test | LoginServer | AltaRia | SqlServer FILE.sql...
# Builds what it needs (installing Mono, Xvfb and xdotool where they are missing) and runs it.
set -e
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v xdotool >/dev/null; then
    apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb xdotool >/dev/null
fi
export MONO_IOMAP=all
display() { if [ -n "$DISPLAY" ]; then "$@"; else xvfb-run -a -s "-screen 0 1024x768x24" "$@"; fi; }
# Mono keeps the registry in files: the Windows firewall's rules key, where LoginServer writes its bans.
registry() {
    export MONO_REGISTRY_PATH="$1/registry"
    mkdir -p "$MONO_REGISTRY_PATH/LocalMachine/system/currentcontrolset/services/sharedaccess/parameters/firewallpolicy/firewallrules"
}
# AltaRia dials My.Settings.ServerIP (AltaRia.exe.config): here, this machine.
local_server() { sed -i "s/203\.0\.113\.10/127.0.0.1/" "$1/AltaRia.exe.config"; }
case "$1" in
test)
    dotnet build -v q -nologo tests/Tests.vbproj
    dotnet build -v q -nologo stubs/SqlServer/SqlServer.vbproj
    bin=tests/bin/Debug/net48
    local_server $bin
    registry $PWD/$bin
    rm -f $bin/timeban.txt
    dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll 001_LoginServer/sql/tAccounts.sql tests/accounts.sql &
    trap "kill $!" EXIT
    for i in $(seq 100); do (echo > /dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
    HOME=$(mktemp -d) display mono $bin/xunit.console.exe $bin/Tests.dll -noappdomain ;;
LoginServer)
    dotnet build -v q -nologo 001_LoginServer/src/LoginServer.vbproj
    bin=001_LoginServer/src/bin/Debug/net48
    registry $PWD/$bin
    display mono $bin/LoginServer.exe ;;
AltaRia)
    dotnet build -v q -nologo 002_AltaRia/src/AltaRia.vbproj
    local_server 002_AltaRia/src/bin/Debug/net48
    display mono 002_AltaRia/src/bin/Debug/net48/AltaRia.exe ;;
SqlServer)
    shift
    dotnet run --project stubs/SqlServer -- "$@" ;;
*)
    echo "usage: ./run.sh test | LoginServer | AltaRia | SqlServer FILE.sql..." >&2
    exit 2 ;;
esac
