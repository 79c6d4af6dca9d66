#!/usr/bin/env bash
# Stand-in for the vendor's site that Updater.exe checks: serves this folder over HTTP on port 80
# of this machine, and points the site's host names at it in the system hosts file (needs root).
cd "$(dirname "$0")"
grep -q " vendor.example" /etc/hosts || echo "127.0.0.1 vendor.example www.vendor.example" >> /etc/hosts
nohup python3 -m http.server 80 --bind 127.0.0.1 > /tmp/vendor-site.log 2>&1 &
for i in $(seq 50); do curl -sf http://vendor.example/soft/egais/lastVersionDescription.txt > /dev/null && exit 0; sleep 0.2; done
echo "site stand-in did not start" >&2; exit 1
