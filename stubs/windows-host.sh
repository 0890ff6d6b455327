#!/usr/bin/env bash
# Stand-in for the Windows machine that the wizard runs on: it lays out a run folder, and
# rebuilds nothing of Windows. Usage: stubs/windows-host.sh RUN_FOLDER; then run the wizard
# in RUN_FOLDER with MONO_REGISTRY_PATH=RUN_FOLDER/registry, and end with umount RUN_FOLDER.
# - RUN_FOLDER is mounted over itself (bindfs) so that every file in it can run, as an .exe
#   does on Windows: the setup that the wizard downloads there among them.
# - Mono starts a program by its name as written, then under its slash path: both forms lead
#   to the msiexec stand-in and to the downloaded setup.
# - The registry is Mono's own; it gets the empty Uninstall key that every 64-bit Windows has.
set -e
stubs=$(cd "$(dirname "$0")" && pwd)
run=$(mkdir -p "$1" && cd "$1" && pwd)
bindfs --perms=a+x "$run" "$run"
cd "$run"
mkdir -p c:/windows/system32 c:/Ralmeno/OneApp \
  registry/LocalMachine/software/wow6432node/microsoft/windows/currentversion/uninstall
for name in 'c:\windows\system32\msiexec.exe' c:/windows/system32/msiexec.exe MsiExec.exe; do
  ln -sfn "$stubs/msiexec" "$name"
done
ln -sfn '../../../c:\Ralmeno\OneApp\RalmenoOneApp Setup.exe' 'c:/Ralmeno/OneApp/RalmenoOneApp Setup.exe'
