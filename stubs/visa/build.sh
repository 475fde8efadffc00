#!/bin/sh
# Builds the VISA stand-in (visa.c) into stubs/build/libvisa32.so, plus the name Mono probes
# for `Lib "VISA32.DLL"` (libVISA32.DLL.so). Use: LD_LIBRARY_PATH=<repo>/stubs/build mono ...
set -e
here=$(cd "$(dirname "$0")" && pwd)
out="$here/../build"
mkdir -p "$out"
gcc -shared -fPIC -O2 -Wall -Wno-misleading-indentation -Wno-format-truncation -o "$out/libvisa32.so" "$here/visa.c" -lm -lpthread
ln -sf libvisa32.so "$out/libVISA32.DLL.so"
echo "built $out/libvisa32.so (+ libVISA32.DLL.so)"
