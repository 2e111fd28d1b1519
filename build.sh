#!/usr/bin/env bash
# Builds every part: the native stand-ins of stubs/native, then PocketRecorder with all it
# references, then the tests. Usage: ./build.sh [test]   ("test" also runs the tests)
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p stubs/native/out
gcc -shared -fPIC -O2 -o stubs/native/out/libkernel32.so stubs/native/kernel32.c
gcc -shared -fPIC -O2 -o stubs/native/out/libwinmm.so stubs/native/winmm.c
gcc -shared -fPIC -O2 -o stubs/native/out/libuser32.so stubs/native/user32.c -lX11 -lpthread
dotnet build -nologo -v q tests/Tests.vbproj
if [ "${1:-}" = test ]; then tests/run; fi
