#!/usr/bin/env bash
# Stand-in support, not the product: plays a radio on a pty pair (socat) and starts the updater on it.
# Usage: bash stubs/radio/start.sh [radio options: --off | --model NAME]   (MOT=... DSP=... pick its firmware)
set -e
here=$(cd "$(dirname "$0")" && pwd)
root=$here/../..
dotnet build -c Release "$here/Radio.vbproj" -v q -nologo
dotnet build "$root/src/RX113Flashwin7.vbproj" -v q -nologo
gcc -shared -fPIC -o "$here/bin/ptyshim.so" "$here/ptyshim.c" -ldl
socat pty,raw,echo=0,link=/tmp/radio pty,raw,echo=0,link=/dev/ttyUSB0 &
sleep 1
mono "$here/bin/Release/Radio.exe" /tmp/radio "${MOT:-$here/firmware/X100_old.mot}" "${DSP:-DigRxx101}" "$@" &
run="mono"
[ -n "${DISPLAY:-}" ] || run="xvfb-run -a mono"
cd "$root/src/bin/Debug/net48"
LD_PRELOAD=$here/bin/ptyshim.so MONO_IOMAP=all $run RX113Flashwin7.exe || true
kill $(jobs -p) 2>/dev/null || true
