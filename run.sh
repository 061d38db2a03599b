#!/usr/bin/env bash
# bash run.sh NAME [args]: runs a program of bin/ (built by build.sh) with Mono, under Xvfb when
# there is no display. NAME: MobileID, VBMagStripeControlSample1, MUGRemoteServer or Examples.
set -u
cd "$(dirname "$0")/bin" || { echo "Run bash build.sh first." >&2; exit 1; }
name=${1:-}
shift || true
case "$name" in
  MobileID|VBMagStripeControlSample1|Examples) ;;
  MUGRemoteServer) ;;
  *) echo "usage: bash run.sh MobileID|VBMagStripeControlSample1|MUGRemoteServer|Examples [args]" >&2; exit 2;;
esac
if [ -z "${DISPLAY:-}" ]; then
  exec xvfb-run -a mono "$name.exe" "$@"
fi
exec mono "$name.exe" "$@"
