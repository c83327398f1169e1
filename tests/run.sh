#!/usr/bin/env bash
# Builds everything and runs the tests under Mono; needs a display (DISPLAY, e.g. Xvfb :99).
set -e
cd "$(dirname "$0")/.."
dotnet build fsACARS.slnx -nologo -v q
# The update check's host name points at the airline's server stand-in on this machine.
grep -q "flightlog.example" /etc/hosts || echo "127.0.0.1 flightlog.example" >> /etc/hosts
export MONO_BROWSER_ENGINE=webkit MONO_IOMAP=all DISPLAY="${DISPLAY:-:99}"
mono ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe tests/bin/Debug/net48/fsACARS.Tests.dll --inprocess --noresult "$@"
