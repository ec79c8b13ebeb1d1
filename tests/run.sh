#!/usr/bin/env bash
# Runs the tests of the built solution on Mono under a virtual display (the README's test command).
# The serial shim (stubs/serial) must be loaded into the test process so SerialPort can open a pty.
shim=$(bash "$(dirname "$0")/../stubs/serial/shim.sh")
# The browser the Internet buttons open is the stand-in stubs/browser/xdg-open (it records the URL).
PATH="$(cd "$(dirname "$0")/../stubs/browser" && pwd):$PATH"
cd "$(dirname "$0")/bin/Debug/net48" || exit 1
exec xvfb-run -a -s "-screen 0 1280x1024x24" env MONO_IOMAP=all LD_PRELOAD="$shim" mono SelmeVo.Tests.exe SelmeVo.Tests.exe -noappdomain -noshadow "$@"
