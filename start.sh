#!/usr/bin/env bash
# Starts MetaX under Mono: builds it if needed, starts the web-service stand-in (stubs/services)
# on 127.0.0.1 and points the program's settings at it. Arguments pass through to MetaX.
set -euo pipefail
cd "$(dirname "$0")"
out=MetaX/src/bin/Release/net48
dotnet build MetaX/src/MetaX.vbproj -c Release -nologo -v q >/dev/null
port=${METAX_SERVICES_PORT:-8765}
python3 stubs/services/services.py "$port" >/dev/null 2>&1 &
services=$!
trap 'kill $services 2>/dev/null' EXIT
local="http://127.0.0.1:$port"
sed -e "s|https://api4.thetvdb.com/v4/|$local/v4/|; s|https://api.themoviedb.org/3/|$local/3/|" \
    -e "s|https://api.tvmaze.com/|$local/tvmaze/|; s|https://itunes.apple.com/search?|$local/search?|" \
    -e "s|https://chapterdb.plex.tv|$local|; s|https://www.updates.example/downloads/|$local/downloads/|" \
    MetaX/src/App.config > "$out/MetaX.exe.config"
export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then
    mono "$out/MetaX.exe" "$@"
else
    xvfb-run -a -s "-screen 0 1600x1200x24" mono "$out/MetaX.exe" "$@"
fi
