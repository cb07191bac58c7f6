#!/usr/bin/env bash
# Starts the valve network stand-in (stubs/ValveNetwork: a device stand-in, not part of the product)
# on a linked pty pair made by socat: the program's side is /dev/ttyUSB90, which its port dialog
# lists, the stand-in's side /tmp/ttyQV_valves (PC_PORT and VALVE_PORT change them). Arguments go to
# the stand-in: valve IDs (default 10 11) and options, e.g.
#   stubs/start-valves.sh 10 11 -16056 11 -fault 10:0x0005
# Builds the stand-in when it is missing. Ctrl-C stops both.
set -euo pipefail
cd "$(dirname "$0")"
PC_PORT=${PC_PORT:-/dev/ttyUSB90}
VALVE_PORT=${VALVE_PORT:-/tmp/ttyQV_valves}
[ -f ValveNetwork/bin/ValveNetwork.exe ] || dotnet build ValveNetwork/ValveNetwork.csproj >/dev/null
socat pty,raw,echo=0,link="$PC_PORT" pty,raw,echo=0,link="$VALVE_PORT" &
socat_pid=$!
trap 'kill $socat_pid 2>/dev/null' EXIT
for i in $(seq 100); do [ -e "$PC_PORT" ] && [ -e "$VALVE_PORT" ] && break; sleep 0.05; done
mono ValveNetwork/bin/ValveNetwork.exe "$VALVE_PORT" "$@"
