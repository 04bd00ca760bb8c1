#!/usr/bin/env bash
# Stand-in for Outlook: makes the stand-in a program of its own named outlook.exe (mkbundle puts
# the built outlook.exe and the Mono runtime into one executable, so that the running process is
# named OUTLOOK and its executable file is the stand-in itself, as EmailHelper expects), then
# starts it in the background when no OUTLOOK process is running. Messages go to $MIRELIA_OUTBOX
# (default ~/MIRELIA/Outbox).
# Usage: stubs/Outlook/start.sh [path to the built outlook.exe]
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
exe=${1:-${MIRELIA_OBJ:+$MIRELIA_OBJ/Outlook/bin/Debug/net48/outlook.exe}}
exe=${exe:-$here/bin/Debug/net48/outlook.exe}
[ -f "$exe" ] || { echo "start.sh: $exe not found; build stubs/Outlook/Outlook.vbproj first" >&2; exit 1; }
run=$here/run
mkdir -p "$run"
for p in /proc/[0-9]*; do
  [ "$(cat "$p/comm" 2>/dev/null)" = "outlook.exe" ] && { echo "Outlook stand-in already running (pid ${p#/proc/})"; exit 0; }
done
# Bundled again only while it is not running: the running program's file must stay in place.
if [ ! -x "$run/outlook.exe" ] || [ "$exe" -nt "$run/outlook.exe" ]; then
  mkbundle --simple -o "$run/outlook.exe" "$exe" --machine-config /etc/mono/4.5/machine.config --config /etc/mono/config >/dev/null
fi
cd "$run"
nohup ./outlook.exe >/dev/null 2>&1 &
echo "Outlook stand-in (pid $!) running; outbox: ${MIRELIA_OUTBOX:-$HOME/MIRELIA/Outbox}"
