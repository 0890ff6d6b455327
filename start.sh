#!/usr/bin/env bash
# Builds and starts the wizard in a run folder outside the source tree (default ~/torrora-run),
# under Xvfb when there is no display.
set -e
[ -n "$DISPLAY" ] || exec xvfb-run -a "$0" "$@"
root=$(cd "$(dirname "$0")" && pwd)
run=${1:-$HOME/torrora-run}
dotnet build -v q "$root/src"
mkdir -p "$run"
cd "$run"
mono "$root/src/bin/Debug/net48/TorroRa.exe"
