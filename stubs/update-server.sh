#!/usr/bin/env bash
# Stand-in for the product's update server: lays out its files in WORK/server (stubs/lay-out.sh),
# then serves that folder over HTTP on 127.0.0.1 port 80 with python3's http.server, which writes
# a line for each request on stderr. Usage: stubs/update-server.sh WORK
set -eu
. "$(dirname "$0")/lay-out.sh"
server_files "$1"
exec python3 -m http.server 80 --bind 127.0.0.1 --directory "$1/server"
