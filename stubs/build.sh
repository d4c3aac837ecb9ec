#!/usr/bin/env bash
set -e
cd "$(dirname "$0")"
mkdir -p bin
gcc -shared -fPIC -O2 -Wall -o bin/libuser32.so user32.c
gcc -shared -fPIC -O2 -Wall -o bin/libXInput9_1_0.so XInput9_1_0.c
gcc -shared -fPIC -O2 -Wall -o bin/libshlwapi.so shlwapi.c
