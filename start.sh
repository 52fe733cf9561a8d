#!/usr/bin/env bash
# Builds and starts one of the two games under Mono: "bash start.sh blip" or "bash start.sh game".
# Without a display it runs under xvfb-run.
set -eu
cd "$(dirname "$0")"
if [ -z "${DISPLAY:-}" ]; then
    exec xvfb-run -a bash "$0" "$@"
fi
case "${1:-}" in
    blip) project=src/App.vbproj; exe=src/bin/App/Debug/net48/App.exe ;;
    game) project=src/Game.csproj; exe=src/bin/Game/Debug/net48/Game.exe ;;
    *) echo "usage: bash start.sh blip|game" >&2; exit 2 ;;
esac
dotnet build "$project" -nologo -v q
# The game opens its sound and video by paths relative to the folder it runs in.
cd "$(dirname "$exe")"
exec mono "$(basename "$exe")"
