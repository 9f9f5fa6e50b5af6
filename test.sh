#!/bin/sh
# Builds the stand-ins in stubs/, the program and its tests, then runs the tests under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
if [ -f stubs/kernel32.c ]; then
    gcc -shared -fPIC -Wl,-soname,libkernel32.so -o stubs/libkernel32.so stubs/kernel32.c
fi
if [ -f stubs/ausb.c ]; then
    gcc -shared -fPIC -o stubs/libausb.so stubs/ausb.c -Lstubs -lkernel32
fi
dotnet build tests
LD_LIBRARY_PATH="$PWD/stubs" xvfb-run -a mono \
    "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    tests/bin/Debug/net48/USBdownload1.Tests.dll -parallel none
