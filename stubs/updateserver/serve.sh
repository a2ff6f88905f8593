#!/usr/bin/env bash
# Stand-in for the update server of 006_Updater (http://updates.example/UpdateConfig.xml), which is
# outside the program. It lays out a folder holding UpdateConfig.xml and the files it lists and serves
# it over HTTP on 127.0.0.1 until stopped:
#   Aurora.exe 2.0.0.0 (newer than the 1.0.0.0 placed in the program folder, so it is downloaded),
#   Updater.exe 1.0.0.0 (not newer than the installed updater, so it is left out).
# Once Aurora.exe 2.0.0.0 is installed, a new check finds the program up to date.
# Usage: serve.sh PORT [PROGRAM_FOLDER]   (PROGRAM_FOLDER gets Aurora.exe 1.0.0.0 when it has none)
set -euo pipefail
port=${1:-8765}
here=$(cd "$(dirname "$0")" && pwd)
www=$(mktemp -d)
mkdir -p "$www/files"
assembly() { # name version out
  printf '[assembly: System.Reflection.AssemblyVersion("%s")]\nclass %s { static void Main() {} }\n' "$2" "$1" > "$www/$1.cs"
  mcs -nologo -out:"$3" "$www/$1.cs" >/dev/null
}
assembly Aurora 2.0.0.0 "$www/files/Aurora.exe"
assembly Updater 1.0.0.0 "$www/files/Updater.exe"
sed "s/PORT/$port/g" "$here/UpdateConfig.xml" > "$www/UpdateConfig.xml"
if [ -n "${2:-}" ] && [ ! -e "$2/Aurora.exe" ]; then assembly Aurora 1.0.0.0 "$2/Aurora.exe"; fi
exec python3 -m http.server "$port" --bind 127.0.0.1 --directory "$www"
