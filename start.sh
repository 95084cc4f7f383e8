#!/usr/bin/env bash
# Builds the updater and the stand-ins, serves the AIOApp stand-in with UpdateServer on a free local port
# and starts the updater against it in the folder run/. The server stops when the updater ends.
set -euo pipefail
cd "$(dirname "$0")"
for project in src/App.vbproj stubs/AIOApp/AIOApp.vbproj stubs/UpdateServer/UpdateServer.vbproj; do
    dotnet build "$project" -nologo -v quiet
done
port=$(python3 -c 'import socket; s = socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
mono stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe stubs/AIOApp/bin/Debug/net48 "$port" &
trap 'kill $!' EXIT
mkdir -p run
cd run
AIOAPP_FILE_LIST_URL="http://127.0.0.1:$port/required_files.json" mono ../src/bin/Debug/net48/AioAppUpdater.exe
