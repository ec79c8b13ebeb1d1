#!/usr/bin/env bash
# Builds the LD_PRELOAD shim ttyshim.so (stand-in for the modem lines of a serial driver, see
# ttyshim.c) into a build folder, unless it is there and newer than the source, and prints its path.
# Usage: LD_PRELOAD=$(bash stubs/serial/shim.sh) MONO_IOMAP=all mono SelmeVo.exe
# The build folder is $SELMEVO_SERIAL_BUILD, default ${TMPDIR:-/tmp}/selmevo-serial-<uid>.
set -euo pipefail
src="$(cd "$(dirname "$0")" && pwd)/ttyshim.c"
build="${SELMEVO_SERIAL_BUILD:-${TMPDIR:-/tmp}/selmevo-serial-$(id -u)}"
mkdir -p "$build"
so="$build/ttyshim.so"
if [ ! "$so" -nt "$src" ]; then
    gcc -shared -fPIC -O2 -o "$so.$$" "$src" -ldl
    mv -f "$so.$$" "$so"
fi
echo "$so"
