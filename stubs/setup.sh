# Sourced by stubs/start.sh and tests/run.sh (from the project's root): builds everything and
# readies this machine for the program. Background processes added to pids end with the script.
pids=()
trap 'kill "${pids[@]}" 2>/dev/null || true' EXIT
dotnet build fsACARS.slnx -nologo -v q
# The host names fixed in the code (the update check, the updater's FTP server) point at the
# stand-ins on this machine; each name is looked for on its own.
for name in flightlog.example ftp.flightlog.example; do
  grep -qE "[[:space:]]${name//./\\.}([[:space:]]|\$)" /etc/hosts || echo "127.0.0.1 $name" >> /etc/hosts
done
export DISPLAY="${DISPLAY:-:99}" MONO_BROWSER_ENGINE=webkit MONO_IOMAP=all
[ -e "/tmp/.X11-unix/X${DISPLAY#:}" ] || { Xvfb "$DISPLAY" -screen 0 1280x1024x24 >/dev/null 2>&1 & pids+=($!); sleep 1; }
