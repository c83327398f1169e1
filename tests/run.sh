#!/usr/bin/env bash
# Builds everything and runs the tests under Mono, on Xvfb :99 unless a display (DISPLAY) is up.
set -e
cd "$(dirname "$0")/.."
source stubs/setup.sh
mono ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe tests/bin/Debug/net48/fsACARS.Tests.dll --inprocess --noresult "$@"
