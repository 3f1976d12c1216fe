#!/usr/bin/env bash
# Starts the program with the caliper stand-in at the other end of a pseudo-terminal pair (as root,
# on the current display). The program sees the line as /dev/ttyUSB3, that is COM3.
#   stubs/start.sh [SERIAL | bt | send FILE] [-- FILE-FOR-THE-PROGRAM]
# SERIAL (default 12345): wired calipers; bt: Bluetooth calipers; send FILE: the calipers send FILE.
# The run folder (run/, ignored by git) keeps HOME, and so the settings, between starts.
set -e
repo=$(cd "$(dirname "$0")/.." && pwd)
run=$repo/run
caliper=()
while [ $# -gt 0 ] && [ "$1" != "--" ]; do caliper+=("$1"); shift; done
[ "$1" = "--" ] && shift
[ ${#caliper[@]} -gt 0 ] || caliper=(12345)
exe=$repo/src/bin/Debug/net48/TalvoLin.exe
[ -f "$exe" ] && [ -f "$repo/stubs/Caliper/bin/Debug/net48/Caliper.exe" ] || {
  dotnet build "$repo/src" -v q && dotnet build "$repo/stubs/Caliper" -v q; }
mkdir -p "$run/home/.mono"
cp "$repo/stubs/mono-config" "$run/home/.mono/config"
socat pty,rawer,echo=0,link=/dev/ttyUSB3 "pty,rawer,echo=0,link=$run/caliper" &
socat_pid=$!
for _ in $(seq 50); do [ -e "$run/caliper" ] && [ -e /dev/ttyUSB3 ] && break; sleep 0.1; done
ln -sfn /dev/ttyUSB3 "$run/COM3"
cd "$run"
HOME=$run/home MONO_IOMAP=all LANG=fi_FI mono "$exe" "$@" &
program_pid=$!
trap 'kill $caliper_pid $socat_pid 2>/dev/null' EXIT
# Calipers that send wait until the Receive window has been started.
[ "${caliper[0]}" = send ] && read -rp "Press Enter when Receive has started, to send ${caliper[1]}: "
mono "$repo/stubs/Caliper/bin/Debug/net48/Caliper.exe" "$run/caliper" "$run/caliper.log" "${caliper[@]}" &
caliper_pid=$!
wait $program_pid
