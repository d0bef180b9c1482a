#!/usr/bin/env bash
# The start command on this machine (Mono, Xvfb or another X display). It builds the program and
# the licence stand-in, makes the stand-in volume N (stubs/make-volume.sh) unless it exists, starts
# the licence stand-in on 127.0.0.1, points the program's settings at both, joins the user to the
# Unix group Administrators (this machine's "Run as administrator") and runs the program.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
top=$(dirname "$here")
volumes=${EVLAREL_VOLUMES:-$top/volumes}
port=${EVLAREL_LICENCE_PORT:-8790}

dotnet build -nologo -v q "$top/src/App.vbproj"
dotnet build -nologo -v q "$here/LicenceServer/LicenceServer.vbproj"
[ -f "$volumes/N.img" ] || bash "$here/make-volume.sh" "$volumes"

config=$top/src/bin/Debug/net48/App.exe.config
setting() { perl -0pi -e 's#(name="'"$1"'".*?<value>).*?(</value>)#${1}'"$2"'${2}#s' "$config"; }
setting VolumePathFormat "$volumes/{0}.img"
setting FeaturesBaseURL "http://127.0.0.1:$port"

mono "$here/LicenceServer/bin/Debug/net48/LicenceServer.exe" "$port" &
server=$!
trap 'kill $server 2>/dev/null || true' EXIT

getent group Administrators >/dev/null || groupadd Administrators
id -nG | grep -qw Administrators || usermod -aG Administrators "$(id -un)"
sg Administrators -c "mono '$top/src/bin/Debug/net48/App.exe'"
