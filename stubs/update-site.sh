#!/usr/bin/env bash
# Stand-in for the update site: lays out a local site for a program, with that program rebuilt at
# a newer version, as the Update Manager reads it (README: "The update site"), then serves it on
# 127.0.0.1 with python3's http.server (unless SERVE=no).
# usage: stubs/update-site.sh PROGRAM.exe NEW_VERSION [SITE_DIR] [PORT]
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
exe=$(realpath "$1"); version=$2; site=${3:-/tmp/obvotix-site}; port=${4:-8765}
name=$(basename "$exe" .exe)
product=$(python3 -c '
import sys, re
data = open(sys.argv[1], "rb").read()
key = "ProductName\0".encode("utf-16-le")
i = data.index(key) + len(key)
i += (4 - i % 4) % 4
print(data[i:data.index(b"\0\0", i) + 1].decode("utf-16-le").rstrip("\0"))' "$exe")
app=${product// /}
dir="$site/${product//\//}"
rm -rf "$site"; mkdir -p "$dir"
dotnet build "$(find "$root" -name "$name.vbproj" | head -1)" -nologo -v q -p:Version="$version" -p:OutputPath="$site/.build/" >/dev/null
cp "$site/.build/$name.exe" "$site/.build/$name.exe.config" "$dir/"
echo "Release notes for $product $version" > "$dir/ReleaseNotes.txt"
files="$name.exe $name.exe.config ReleaseNotes.txt"
printf '%s\n' $files > "$site/masterlist.txt"
{
  echo "' IS:VersionString $version"
  echo "' IS:UpdateAvailable True"
  echo "' IS:MinVer 1.0.0"
  for f in $files; do
    v=""; [ "${f##*.}" = exe ] && v="$version.0"
    printf 'Program Files\t%s\t%s\t%s\n' "$f" "$v" "$(stat -c %s "$dir/$f")"
  done
} > "$dir/${app}1_Latest.txt"
printf "' IS:AppName %s\n[Program Files]\nTarget=%s\nSelfRegistering=No\n" "$name" "$(dirname "$exe")" > "$dir/${app}1_FGI.txt"
rm -rf "$site/.build"
# The update address is the program's GAL setting "OBVOTIXUpdateURL.NET" (Mono keeps the registry in files).
reg="$HOME/.mono/registry/CurrentUser/software/talrazo associates, ltd/${name,,}"
mkdir -p "$reg"
printf '<values>\n<value name="OBVOTIXUpdateURL.NET"\ntype="string">127.0.0.1:%s</value>\n</values>\n' "$port" > "$reg/values.xml"
echo "update site for $product $version in $site, address 127.0.0.1:$port"
[ "${SERVE:-yes}" = no ] && exit 0
cd "$site" && exec python3 -m http.server --bind 127.0.0.1 "$port"
