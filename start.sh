#!/usr/bin/env bash
# Starts LocalizzatoreGPS under Mono from its build folder (built first when missing): makes the
# virtual GPS port as a socat pty pair (COM1 there for the program, GPS1 beside it for navigation
# software or `cat`), preloads the coredll stand-in's ioctl shim so that SerialPort opens the pty,
# sets MONO_IOMAP=all and uses Xvfb when there is no DISPLAY.
set -eu
root=$(cd "$(dirname "$0")" && pwd)
out="$root/src/bin/Debug/net48"
[ -f "$out/LocalizzatoreGPS.exe" ] || dotnet build "$root/src/LocalizzatoreGPS.vbproj" -v q
cd "$out"
socat pty,raw,echo=0,link=COM1 pty,raw,echo=0,link=GPS1 &
trap 'kill $! 2>/dev/null' EXIT
for _ in $(seq 50); do [ -e COM1 ] && break; sleep 0.1; done
run=(env MONO_IOMAP=all LD_PRELOAD="$out/libcoredll.so" mono LocalizzatoreGPS.exe "$@")
if [ -n "${DISPLAY:-}" ]; then "${run[@]}"; else xvfb-run -a -s "-screen 0 1024x768x24" "${run[@]}"; fi
