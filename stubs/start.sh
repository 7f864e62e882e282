#!/usr/bin/env bash
# Starts the program with the stand-ins for its devices: the receivers and the GSM dialer
# (stubs/Devices, on pty pairs joined by socat), the printer (stubs/printer.sh) and, where there
# is no display, Xvfb. This terminal becomes the devices' console: type the operator lines there.
# In System Settings, take /tmp/nursecall/rs485 as the RS-485 port and /tmp/nursecall/gsm as the GSM port.
# What the program itself prints (Mono, sound) goes to /tmp/nursecall/program.log.
set -e
cd "$(dirname "$0")/.."
D=/tmp/nursecall
mkdir -p $D
dotnet build -nologo -v q src >/dev/null
dotnet build -nologo -v q stubs/Devices >/dev/null
bash stubs/printer.sh
if [ -z "$DISPLAY" ]; then
  Xvfb :7 -screen 0 1280x1024x24 >/dev/null 2>&1 & export DISPLAY=:7
fi
trap 'kill $(jobs -p) 2>/dev/null' EXIT
socat pty,link=$D/rs485,raw,echo=0 pty,link=$D/rs485-dev,raw,echo=0 & socat pty,link=$D/gsm,raw,echo=0 pty,link=$D/gsm-dev,raw,echo=0 &
sleep 1
LD_PRELOAD=$PWD/stubs/Devices/bin/Debug/net48/ptyshim.so mono src/bin/Debug/net48/WindowsApplication1.exe >$D/program.log 2>&1 &
mono stubs/Devices/bin/Debug/net48/Devices.exe $D/rs485-dev $D/gsm-dev "${RECEIVERS:-2}"
