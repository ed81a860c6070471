#!/usr/bin/env bash
# The start command: runs the real MelviDor.exe under Mono with the stand-ins from stubs/ in place
# of the outside hosts, and exits with its exit code.
# Usage: stubs/start.sh [REGISTRY_DIR] [SERVED_DIR] [APP_DIR]
#   REGISTRY_DIR  Mono registry folder read as HKLM (default: stubs/registry, a machine with .NET
#                 2.0, 3.0 and 3.5 and without .NET 4)
#   SERVED_DIR    folder served as the download hosts, a file per URL path (default: laid out anew
#                 from the stand-ins, with the installer's approved .kwh made by examples/MakeKwh)
#   APP_DIR       folder that MelviDor.exe is copied to and run from; the launcher keeps its log
#                 and the downloaded DTISQLInstaller.exe there (default: the program's build folder)
# SKIP_BUILD=1 skips the build, for a tree built already.
set -u
here=$(cd "$(dirname "$0")" && pwd)
root=$(dirname "$here")
out=bin/Debug/net48
[ -n "${SKIP_BUILD:-}" ] || dotnet build "$root/MelviDor.sln" -nologo -v q >&2 || exit 2

reg=$(realpath "${1:-$here/registry}")
app=$(realpath -m "${3:-$root/src/$out}")
work=$(mktemp -d)
served=${2:-$work/served}
if [ -z "${2:-}" ]; then
  dotnet4="$served/download/5/6/2/562A10F9-C9F4-4313-A044-9C94E0A8FAC8"
  mkdir -p "$dotnet4" "$served/programs"
  cp "$here/DotNet4Installer/$out/dotNetFx40_Client_x86_x64.exe" "$dotnet4/"
  cp "$here/DTISQLInstaller/$out/DTISQLInstaller.exe" "$served/programs/"
  mono "$root/examples/MakeKwh/$out/MakeKwh.exe" "$served/programs/DTISQLInstaller.exe" >/dev/null || exit 2
fi
if [ "$app" != "$root/src/$out" ]; then
  mkdir -p "$app" && cp "$root/src/$out"/MelviDor.exe* "$root/src/$out"/*.dll "$app/" || exit 2
fi

pids=()
cleanup() { [ ${#pids[@]} -eq 0 ] || kill "${pids[@]}" 2>/dev/null; rm -rf "$work"; }
trap cleanup EXIT
bash "$here/certs.sh" "$work" || exit 2

port=$((20000 + RANDOM % 20000))
mono "$here/DownloadServer/$out/DownloadServer.exe" "$port" "$served" "$work/host.pfx" > "$app/DownloadServer.log" 2>&1 &
pids+=($!)
for _ in $(seq 50); do grep -q Listening "$app/DownloadServer.log" && break; sleep 0.2; done

if [ -z "${DISPLAY:-}" ]; then
  n=99; while [ -e "/tmp/.X$n-lock" ]; do n=$((n + 1)); done
  Xvfb ":$n" -noreset -screen 0 1024x768x24 >/dev/null 2>&1 &
  pids+=($!)
  export DISPLAY=":$n"
  sleep 1
fi

# A TEMP of its own: the .NET 4 installer lands there, and a single-instance socket left by a
# killed run cannot stop this one. The shutdown stand-in's folder is the current folder.
mkdir -p "$work/temp"
cd "$here/Shutdown/$out" || exit 2
TEMP="$work/temp" TMPDIR="$work/temp" MONO_IOMAP=all MONO_REGISTRY_PATH="$reg" \
  XDG_CONFIG_HOME="$work/config" http_proxy="http://127.0.0.1:$port" mono "$app/MelviDor.exe"
exit $?
