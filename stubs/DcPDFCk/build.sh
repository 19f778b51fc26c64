#!/bin/sh
# Builds the DcPDFCk stand-in (see DcPDFCk.c): stubs/DcPDFCk/libDcPDFCk.so (needs gcc and zlib1g-dev)
set -e
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -Wall -o libDcPDFCk.so DcPDFCk.c -lz
