#!/usr/bin/env bash
# Builds the program and starts it in its own folder, with the stand-ins from stubs/ in place.
set -eu
top=$(cd "$(dirname "$0")" && pwd)
dotnet build "$top/src/GarvoLor.vbproj" -nologo -v q | grep -E " error |Build succeeded" | sort -u
app="$top/src/bin/Debug/net48"
# The Windows registry key that the program reads at start (stubs/registry).
mkdir -p "$app/registry"; cp -rn "$top/stubs/registry/." "$app/registry/"
# The QuickBooks stand-in's sample company data (stubs/QuickBooks), kept once it is there.
cp -n "$top"/stubs/QuickBooks/*.xml "$app/"
export MONO_REGISTRY_PATH="$app/registry" MONO_IOMAP=all
cd "$app"
exec mono GarvoLor.exe "$@"
