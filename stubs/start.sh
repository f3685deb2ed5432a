#!/bin/bash
# Builds and starts the program under Mono with its stand-ins: TCI on ws://127.0.0.1:50001,
# the DX cluster on 127.0.0.1:7300, the web services on 127.0.0.1:443 (TLS setup needs root),
# OmniRig from src/bin/Debug/net48/OmniRig.state. The stand-ins' logs and the TCI input file
# are in /tmp/twigger/. Without a display, run it under xvfb-run.
set -e
cd "$(dirname "$0")/.."
bash stubs/WebServer/setup-tls.sh > /dev/null
gcc -shared -fPIC -O2 -o stubs/native/libwinapi.so stubs/native/winapi.c
for p in src stubs/TciServer stubs/ClusterServer stubs/WebServer; do dotnet build $p -nologo -v q > /dev/null; done
out=src/bin/Debug/net48
cp stubs/native/Twigger.exe.config stubs/native/System.Data.SQLite.dll.config stubs/native/libwinapi.so $out/
mkdir -p /tmp/twigger && touch /tmp/twigger/tci.in
mono stubs/TciServer/bin/Debug/net48/TciServer.exe 50001 /tmp/twigger/tci.in < /dev/null > /tmp/twigger/tci.log 2>&1 &
mono stubs/ClusterServer/bin/Debug/net48/ClusterServer.exe 7300 > /tmp/twigger/cluster.log 2>&1 &
mono stubs/WebServer/bin/Debug/net48/WebServer.exe 443 > /tmp/twigger/web.log 2>&1 &
trap 'kill $(jobs -p) 2> /dev/null' EXIT
export FONTCONFIG_FILE=$PWD/stubs/native/fonts.conf
cd $out && MONO_IOMAP=all mono Twigger.exe
