#!/usr/bin/env bash
# Builds and starts the wizard in a run folder outside the source tree (default ~/torrora-run),
# on the stand-ins from stubs/, under Xvfb when there is no display.
set -e
[ -n "$DISPLAY" ] || exec xvfb-run -a "$0" "$@"
root=$(cd "$(dirname "$0")" && pwd)
run=$(realpath -m "${1:-$HOME/torrora-run}")
dotnet build -v q "$root/src"
"$root/stubs/windows-host.sh" "$run"
"$root/stubs/download-server.sh" &
server=$!
trap 'kill $server; cd / && umount "$run"' EXIT
cd "$run"
MONO_REGISTRY_PATH=$run/registry mono "$root/src/bin/Debug/net48/TorroRa.exe"
