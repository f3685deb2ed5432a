#!/bin/bash
# Builds the program, its stand-ins and the tests, then runs all tests under Mono and Xvfb.
# Needs root once for the web stand-in's TLS setup (stubs/WebServer/setup-tls.sh).
set -e
cd "$(dirname "$0")/.."
bash stubs/WebServer/setup-tls.sh > /dev/null
gcc -shared -fPIC -O2 -o stubs/native/libwinapi.so stubs/native/winapi.c
dotnet build tests/Twigger.Tests -nologo -v q
out=tests/Twigger.Tests/bin/Debug/net48
cp stubs/native/Twigger.exe.config stubs/native/System.Data.SQLite.dll.config stubs/native/libwinapi.so $out/
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/* $out/
rm -rf $out/Twigger.ini $out/twigger-log.sqlite $out/Logs
cd $out
set +e
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1400x900x24" mono xunit.console.exe Twigger.Tests.dll -noshadow "$@" | tee xunit.out
summary=$(grep -o "Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*" xunit.out | tail -1)
read total errors failed skipped <<< "$(echo "$summary" | tr -dc '0-9 ' | tr -s ' ')"
echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed"
[ -n "$summary" ] && [ "$((errors + failed))" = 0 ]
