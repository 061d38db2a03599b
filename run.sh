#!/usr/bin/env bash
# bash run.sh NAME [args]: runs a program of bin/ (built by build.sh) with Mono, under Xvfb when
# there is no display. NAME: MobileID, VBMagStripeControlSample1, MUGRemoteServer or Examples.
set -u
cd "$(dirname "$0")/bin" || { echo "Run bash build.sh first." >&2; exit 1; }
name=${1:-}
shift || true
case "$name" in
  MobileID|VBMagStripeControlSample1|Examples) ;;
  MUGRemoteServer) exec mono MUGRemoteServer.exe "$@";;
  *) echo "usage: bash run.sh MobileID|VBMagStripeControlSample1|MUGRemoteServer|Examples [args]" >&2; exit 2;;
esac
# MobileID and Examples need the remote-server stand-in: started in the background unless one
# already listens, and stopped when the program ends.
server_up() { (exec 3<>/dev/tcp/127.0.0.1/18080) 2>/dev/null; }
if [ "$name" != VBMagStripeControlSample1 ] && ! server_up; then
  mono MUGRemoteServer.exe > MUGRemoteServer.log 2>&1 &
  server_pid=$!
  trap 'kill $server_pid 2>/dev/null; wait $server_pid 2>/dev/null' EXIT
  for _ in $(seq 50); do server_up && break; sleep 0.2; done
fi
# After an update MUGPDAUpdate.exe (bin/MUStaging) starts bin/MobileID.exe again: the server and
# the display stay until both have ended too.
program='mono "$0.exe" "$@"; rc=$?
while pgrep -f "$PWD/(MUStaging/MUGPDAUpdate|$0)\.exe" > /dev/null; do sleep 1; done; exit $rc'
if [ -z "${DISPLAY:-}" ]; then
  xvfb-run -a bash -c "$program" "$name" "$@"
else
  bash -c "$program" "$name" "$@"
fi
