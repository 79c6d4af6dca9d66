#!/usr/bin/env bash
# Builds and starts the УТМ stand-in at the address [EGAIS] UTM= of the Config.ini given.
set -e
config=$(readlink -f "${1:-bin/Config.ini}")
cd "$(dirname "$0")"
dotnet build -nologo -v q UTM.vbproj > /dev/null
nohup mono bin/UTM.exe "$config" > /tmp/utm-stand-in.log 2>&1 &
url=$(grep -i '^UTM=' "$config" | cut -d= -f2- | tr -d '\r')
for i in $(seq 50); do curl -sf "$url/opt/out" > /dev/null && exit 0; sleep 0.2; done
echo "УТМ stand-in did not start" >&2; exit 1
