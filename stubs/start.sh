#!/usr/bin/env bash
# Builds everything, starts the airline's server and FTP stand-ins and fsACARS under Xvfb (display
# :99 unless DISPLAY is set), from the program's output folder, where simulator.txt lies.
set -e
cd "$(dirname "$0")/.."
source stubs/setup.sh
# Windows holds the browser's navigation sound that Form1 reads and puts back; Mono's registry
# starts empty, so it is given the value Windows sets when it is missing.
sound=~/.mono/registry/CurrentUser/appevents/schemes/apps/explorer/navigating/.current
[ -f "$sound/values.xml" ] || { mkdir -p "$sound"; printf '<values>\n<value name=""\ntype="string">%s</value>\n</values>\n' 'C:\Windows\media\Windows Navigation Start.wav' > "$sound/values.xml"; }
(cd stubs/FlightLogServer/bin/Debug/net48 && exec mono FlightLogServer.exe 80 flightlog.example) & pids+=($!)
# The maker's FTP server, from which the update fetches fsacarsUpdater.exe, with the login it passes.
/usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 21 -u UPDATE_FTP_USER -P UPDATE_FTP_PASSWORD -d "$PWD/stubs/fsacarsUpdater/bin/Debug/net48" 2>/dev/null & pids+=($!)
cd src/bin/Debug/net48 && mono fsACARS.exe
