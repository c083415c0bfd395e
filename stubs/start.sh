#!/usr/bin/env bash
# Starts the starter against the update server's stand-in (stubs/UpdateServer), which serves stubs/update:
#   bash stubs/start.sh [ARGUMENTS FOR QUESCALL]   (PORT chooses the server's port, 8080 if unset)
set -e
cd "$(dirname "$0")/.."
for project in stubs/Quescall stubs/UpdateServer src; do dotnet build -nologo -v q "$project"; done
port=${PORT:-8080}
mono stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe stubs/update "$port" &
server=$!
trap 'kill $server' EXIT
sleep 1
http_proxy=http://127.0.0.1:$port/ mono src/bin/Debug/net48/QuescallStarter.exe "$@"
