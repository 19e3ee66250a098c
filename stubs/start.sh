#!/bin/bash
# Starts the program against the stand-in update server, in the install folder given (default: the current one).
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
port=${PORT:-8765}
dotnet build "$root/src" -o "$root/src/bin/start" >/dev/null
dotnet build "$root/stubs/ServiceTool" -o "$root/stubs/update-server/release" >/dev/null
python3 -m http.server --bind 127.0.0.1 "$port" --directory "$root/stubs/update-server" >/dev/null 2>&1 &
trap "kill $!" EXIT
sleep 1
mkdir -p "${1:-.}" && cd "${1:-.}"
WEBORG=http://127.0.0.1:$port/ MONO_IOMAP=all mono "$root/src/bin/start/AzureBootloader.exe"
