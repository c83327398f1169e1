#!/usr/bin/env bash
# Builds everything, starts the airline's server stand-in and fsACARS under Xvfb (display :99
# unless DISPLAY is set), from the program's output folder, where simulator.txt lies.
set -e
cd "$(dirname "$0")/.."
dotnet build fsACARS.slnx -nologo -v q
# The update check's host name points at the airline's server stand-in on this machine.
grep -q "flightlog.example" /etc/hosts || echo "127.0.0.1 flightlog.example" >> /etc/hosts
export DISPLAY="${DISPLAY:-:99}" MONO_BROWSER_ENGINE=webkit MONO_IOMAP=all
[ -e "/tmp/.X11-unix/X${DISPLAY#:}" ] || { Xvfb "$DISPLAY" -screen 0 1280x1024x24 >/dev/null 2>&1 & sleep 1; }
(cd stubs/FlightLogServer/bin/Debug/net48 && exec mono FlightLogServer.exe 80 flightlog.example) &
trap 'kill $! 2>/dev/null' EXIT
cd src/bin/Debug/net48 && mono fsACARS.exe
