#!/usr/bin/env bash
# Starts a serial device stand-in: a socat pseudo-terminal pair PORT <-> .PORT.dev (beside PORT; the
# dot keeps it out of SerialPort.GetPortNames, so a search never probes it), and the device program on
# that end (the program is called with it appended to its arguments).
# The program under test opens PORT as its serial port; it must run with the shim preloaded
# (LD_PRELOAD=$(bash stubs/serial/shim.sh)) and MONO_IOMAP=all.
# Usage: start.sh PORT DEVICE-COMMAND [ARGS...]
#   PORT   a path for the port link: a name such as COM7 (relative: opened from the program's working
#          folder) or /dev/ttyS77 (listed by SerialPort.GetPortNames, so the port search finds it;
#          needs write access to /dev).
# Runs until the device program ends or the script gets SIGTERM/SIGINT; then stops socat, which
# removes both links. A device program prints a line "ready" once it has opened its end, so a
# caller can wait for that before it talks to PORT.
set -uo pipefail
if [ $# -lt 2 ]; then echo "usage: $0 PORT DEVICE-COMMAND [ARGS...]" >&2; exit 2; fi
port="$1"; shift
dev="$(dirname "$port")/.$(basename "$port").dev"
for l in "$port" "$dev"; do [ -L "$l" ] && rm -f "$l"; done
socat pty,raw,echo=0,link="$port" pty,raw,echo=0,link="$dev" &
socat_pid=$!
device_pid=
stop() {
    [ -n "$device_pid" ] && kill "$device_pid" 2>/dev/null
    kill "$socat_pid" 2>/dev/null
    wait 2>/dev/null
}
trap 'stop; exit 0' TERM INT
for _ in $(seq 200); do
    [ -e "$port" ] && [ -e "$dev" ] && break
    sleep 0.05
done
if [ ! -e "$dev" ]; then echo "socat did not make $port" >&2; stop; exit 1; fi
"$@" "$dev" &
device_pid=$!
wait "$device_pid"
status=$?
device_pid=
stop
exit "$status"
