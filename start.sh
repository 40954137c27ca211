#!/usr/bin/env bash
# Starts one of the programs as a user would, against the stand-ins of stubs/:
#   ./start.sh Capnhat | Capnhatphienbanmoi
# It builds, lays out the product folder and the update server's files in WORK (default ./work),
# starts the server, runs the program with mono on $DISPLAY (under Xvfb where there is none),
# waits for the programs that it hands over to, then prints the requests the server saw.
# MAYCHU=host points every copy at another server host (default localhost).
set -eu
cd "$(dirname "$0")"
case "${1:-}" in
  Capnhat) exe=Capnhat/Capnhat.exe ;;
  Capnhatphienbanmoi) exe=NEN_HD/Capnhatphienbanmoi.exe ;;
  *) echo "usage: $0 Capnhat|Capnhatphienbanmoi" >&2; exit 2 ;;
esac
mkdir -p "${WORK:=work}" && work=$(cd "$WORK" && pwd)
dotnet build -v q --nologo Capnhat/src >/dev/null && dotnet build -v q --nologo Capnhatphienbanmoi/src >/dev/null
. stubs/lay-out.sh
product_folder "$work"
# Capnhat runs first in the product and brings Data1 up to date before it hands over: without it,
# the Update.exe stand-in (Capnhat) would update Data1 over the dlls it runs from.
[ "$1" = Capnhat ] || version "$work/NEN_HD/Log1.xml" 1.0 2.0 1.0
stubs/update-server.sh "$work" >/dev/null 2>"$work/server.log" &
server=$!
trap 'kill $server ${xvfb:-} 2>/dev/null' EXIT
until (exec 3<>/dev/tcp/127.0.0.1/80) 2>/dev/null; do kill -0 $server; sleep 0.2; done
if [ -z "${DISPLAY:-}" ]; then
  rm -f "$work/display"
  Xvfb -displayfd 3 -noreset -screen 0 1024x768x24 3>"$work/display" 2>/dev/null &
  xvfb=$!
  until [ -s "$work/display" ]; do sleep 0.2; done
  export DISPLAY=:$(cat "$work/display")
fi
(cd "$work" && mono "$work/$exe")
while pgrep -f "^[^ ]*mono[^ ]* $work/" >/dev/null; do sleep 0.5; done
cat "$work/server.log"
