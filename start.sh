#!/usr/bin/env bash
# Builds the program and starts it in its own folder, with the stand-ins from stubs/ in place.
set -eu
top=$(cd "$(dirname "$0")" && pwd)
dotnet build "$top/src/GarvoLor.vbproj" -nologo -v q | grep -E " error |Build succeeded" | sort -u
app="$top/src/bin/Debug/net48"
# The card gateways' stand-in (stubs/Gateway: Authorize.Net and HPS) on 127.0.0.1:8089, unless something listens there.
dotnet build "$top/stubs/Gateway/Gateway.vbproj" -nologo -v q | grep -E " error |Build succeeded" | sort -u
gw="$top/stubs/Gateway/bin/Debug/net48"
if ! (exec 3<>/dev/tcp/127.0.0.1/8089) 2>/dev/null; then
  nohup mono "$gw/Gateway.exe" 8089 >"$gw/gateway.log" 2>&1 &
fi
# The Windows registry key that the program reads at start (stubs/registry).
mkdir -p "$app/registry"; cp -rn "$top/stubs/registry/." "$app/registry/"
# The QuickBooks stand-in's sample company data (stubs/QuickBooks), kept once it is there.
cp -n "$top"/stubs/QuickBooks/*.xml "$app/"
export MONO_REGISTRY_PATH="$app/registry" MONO_IOMAP=all
cd "$app"
exec mono GarvoLor.exe "$@"
