#!/usr/bin/env bash
# Builds the three programs and the stand-ins into bin/, then runs the tests under xvfb-run.
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p bin
gcc -shared -fPIC -O2 -Wall -o bin/libkernel32.so stubs/native/kernel32.c
gcc -shared -fPIC -O2 -Wall -o bin/libuser32.so stubs/native/user32.c -lX11 -lXtst -lpthread
dotnet build MP40.slnx
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
# The tests keep their INI and logs out of the user's own.
XDG_CONFIG_HOME=$(mktemp -d) MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/bin" xvfb-run -a -s "-screen 0 1024x768x24" \
  mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/MP40.Tests.dll
