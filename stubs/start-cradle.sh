#!/bin/bash
# Stands in for plugging a docking station (cradle) with a docked instrument into a USB port:
# builds the pty shim and the stand-in, makes a socat pty pair, links the program's end at
# /dev/ttyUSB<N>, registers it in Mono's registry as the model's USB device and starts the
# stand-in (stubs/CradleSim) on the other end.
#   stubs/start-cradle.sh MODEL N [--tcp]   MODEL: SDM-3R SDM-E2 SDM-2012 SDM-2009 SDM-CX2 SDM-03
#   stubs/start-cradle.sh stop N            unplugs it again
# Dock/undock while running:  echo undock >> $CRADLESIM_DIR/cradle<N>.ctl   (also: dock, status, ...)
# Needs (Debian): socat, gcc + libc6-dev, mono-complete, dotnet SDK; run as root (registry, /dev).
# Start DockingE2 with LD_PRELOAD=$CRADLESIM_DIR/libptyshim.so so Mono's SerialPort opens the pty.
set -e
HERE="$(cd "$(dirname "$0")" && pwd)"
DIR="${CRADLESIM_DIR:-/tmp/cradlesim}"
mkdir -p "$DIR"
MODEL="$1"; N="$2"
[ -n "$N" ] || { echo "usage: $0 MODEL N [--tcp] | stop N" >&2; exit 2; }
SIM="$DIR/bin/CradleSim.exe"

if [ "$MODEL" = stop ]; then
  if [ -f "$DIR/cradle$N.pids" ]; then
    read -r model pids < "$DIR/cradle$N.pids"
    for p in $pids; do kill "$p" 2>/dev/null || true; done
    mono "$SIM" unregister "$model" "/dev/ttyUSB$N" "$N" || true
    rm -f "$DIR/cradle$N.pids" "/dev/ttyUSB$N"
  fi
  exit 0
fi

# the LD_PRELOAD library (gcc, libc6-dev) and the stand-in program (dotnet SDK, net48)
if [ ! -f "$DIR/libptyshim.so" ] || [ "$HERE/ptyshim.c" -nt "$DIR/libptyshim.so" ]; then
  cc -shared -fPIC -O2 -o "$DIR/libptyshim.so" "$HERE/ptyshim.c" -ldl
fi
if [ ! -f "$SIM" ] || [ -n "$(find "$HERE/CradleSim" -newer "$SIM" -type f ! -path '*/obj/*' | head -1)" ]; then
  dotnet build "$HERE/CradleSim/CradleSim.vbproj" -o "$DIR/bin" -nologo -v q >"$DIR/build.log" 2>&1 || { cat "$DIR/build.log"; exit 1; }
fi

"$0" stop "$N"
socat "pty,rawer,link=/dev/ttyUSB$N" "pty,rawer,link=$DIR/sim$N" >/dev/null 2>>"$DIR/socat$N.log" </dev/null &
SOCAT=$!
for i in $(seq 50); do [ -e "/dev/ttyUSB$N" ] && [ -e "$DIR/sim$N" ] && break; sleep 0.1; done
mono "$SIM" register "$MODEL" "/dev/ttyUSB$N" "$N"
touch "$DIR/cradle$N.ctl"
nohup mono "$SIM" "$MODEL" "$DIR/sim$N" "$DIR/cradle$N.ctl" $3 -v >"$DIR/cradle$N.log" 2>&1 </dev/null &
echo "$MODEL $SOCAT $!" > "$DIR/cradle$N.pids"
sleep 1
head -1 "$DIR/cradle$N.log"
echo "port /dev/ttyUSB$N; control: echo undock >> $DIR/cradle$N.ctl; log: $DIR/cradle$N.log"
