#!/usr/bin/env bash
# Starts the updater on this machine. Stand-in for the update server: Python's own http.server on
# 127.0.0.1 serves the folder given (bbupd.txt and the NAME.zip files); the two BBLconfig.ini keys
# beside the exe are pointed at it, the program runs under Mono, and the server stops with it.
# Usage: bash stubs/start.sh FOLDER   (PORT=8642 by default)
set -eu
folder=$(cd "${1:?usage: bash stubs/start.sh FOLDER-WITH-bbupd.txt-AND-ZIPS}" && pwd)
port=${PORT:-8642}
url=http://127.0.0.1:$port/
top=$(cd "$(dirname "$0")/.." && pwd)
out=$top/002_BBloggerUpgrade/src/bin/Debug/net48
dotnet build "$top/002_BBloggerUpgrade/src/BBloggerUpgrade.vbproj" -nologo -v q
python3 -m http.server "$port" --bind 127.0.0.1 --directory "$folder" >/dev/null 2>&1 &
server=$!
trap 'kill $server' EXIT
python3 - "$out" "$url" <<'PY'
import ctypes, sys
ini = ctypes.CDLL(sys.argv[1] + "/libinistub.so")
for key, value in (("UpdateInfoUrl", sys.argv[2] + "bbupd.txt"), ("UpdateFilesUrl", sys.argv[2])):
    ini.WritePrivateProfileString(b"MainConfiguration", key.encode(), value.encode(), (sys.argv[1] + "/BBLconfig.ini").encode())
PY
cd "$out"
MONO_IOMAP=all mono BBloggerUpgrade.exe
