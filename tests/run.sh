#!/usr/bin/env bash
# Runs the tests of the built solution on Mono under a virtual display (the README's test command).
cd "$(dirname "$0")/bin/Debug/net48" || exit 1
exec xvfb-run -a -s "-screen 0 1280x1024x24" env MONO_IOMAP=all mono SelmeVo.Tests.exe SelmeVo.Tests.exe -noappdomain -noshadow "$@"
