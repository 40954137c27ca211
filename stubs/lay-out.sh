#!/usr/bin/env bash
# Stand-in for what the product's installer leaves on a customer's machine and for the files of
# its update server, laid out in a work folder WORK from this repo's build output:
#   WORK/NEN_HD   the product folder: Temp/, Log1.xml and Log.xml at 1.0, the built Capnhatphienbanmoi
#   WORK/Capnhat  the built Capnhat, run from outside the folder that it updates
#   WORK/server   what stubs/update-server.sh serves: SaoluuHD/Update/ with Log1.xml and Log.xml at 2.0,
#                 Data1.zip (the built Capnhatphienbanmoi) and Phienbanmoi.zip (Update.exe: the built
#                 Capnhat under the installer's name, standing in for it)
# Each copy that runs gets Maychu = $MAYCHU (default localhost) and Thumuc = WORK/NEN_HD in its .exe.config.
# Source it, or run it as: stubs/lay-out.sh product_folder|server_files WORK
top=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
capnhat_bin=$top/Capnhat/src/bin/Debug/net48
capnhatphienbanmoi_bin=$top/Capnhatphienbanmoi/src/bin/Debug/net48

configure() { # FILE.exe.config WORK
  sed -i -e "/name=\"Maychu\"/{n;s|<value>.*</value>|<value>${MAYCHU:-localhost}</value>|}" \
    -e "/name=\"Thumuc\"/{n;s|<value>.*</value>|<value>$2/NEN_HD</value>|}" "$1"
}

version() { # FILE PHIENBANMOI DATA1 DATA2
  printf '<?xml version="1.0" encoding="utf-8"?>\n<update><version><Phienbanmoi>%s</Phienbanmoi><Data1>%s</Data1><Data2>%s</Data2></version></update>\n' "$2" "$3" "$4" > "$1"
}

product_folder() { # WORK
  rm -rf "$1/NEN_HD" "$1/Capnhat"
  mkdir -p "$1/NEN_HD/Temp" "$1/Capnhat"
  cp "$capnhatphienbanmoi_bin"/* "$1/NEN_HD/" && configure "$1/NEN_HD/Capnhatphienbanmoi.exe.config" "$1"
  cp "$capnhat_bin"/* "$1/Capnhat/" && configure "$1/Capnhat/Capnhat.exe.config" "$1"
  version "$1/NEN_HD/Log1.xml" 1.0 1.0 1.0
  version "$1/NEN_HD/Log.xml" 1.0 1.0 1.0
}

server_files() { # WORK
  local up=$1/server/SaoluuHD/Update zips=$1/server/zips
  rm -rf "$1/server" && mkdir -p "$up" "$zips/Data1" "$zips/Phienbanmoi"
  version "$up/Log1.xml" 2.0 2.0 2.0
  version "$up/Log.xml" 2.0 2.0 2.0
  cp "$capnhatphienbanmoi_bin"/*.exe "$capnhatphienbanmoi_bin"/*.dll "$capnhatphienbanmoi_bin"/*.config "$zips/Data1/"
  configure "$zips/Data1/Capnhatphienbanmoi.exe.config" "$1"
  cp "$capnhat_bin/Capnhat.exe" "$zips/Phienbanmoi/Update.exe"
  cp "$capnhat_bin/Capnhat.exe.config" "$zips/Phienbanmoi/Update.exe.config"
  configure "$zips/Phienbanmoi/Update.exe.config" "$1"
  (cd "$zips/Data1" && python3 -m zipfile -c "$up/Data1.zip" *)
  (cd "$zips/Phienbanmoi" && python3 -m zipfile -c "$up/Phienbanmoi.zip" *)
  rm -rf "$zips"
}

[ "${BASH_SOURCE[0]}" != "$0" ] || "$@"
