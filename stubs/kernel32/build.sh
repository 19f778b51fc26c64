#!/bin/sh
# Builds the kernel32 stand-in (see kernel32.c): stubs/kernel32/libkernel32.so
set -e
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -Wall -o libkernel32.so kernel32.c -ldl
