#!/usr/bin/env bash
# Builds the program and its tests, then runs the tests under Mono with an X display.
# Prints the closing line "P passed, F failed".
set -u
log=$(mktemp)
top=$(cd "$(dirname "$0")/.." && pwd)
cd "$top"
dotnet build tests/GarvoLor.Tests/GarvoLor.Tests.vbproj -nologo -v q 2>&1 | grep -E " error |Build succeeded|FAILED" | sort -u
out=tests/GarvoLor.Tests/bin/Debug/net48
[ -f "$out/GarvoLor.Tests.dll" ] || { echo "0 passed, 1 failed"; exit 1; }
# The card gateways' stand-in (stubs/Gateway) on a free port, which the tests read from GARVOLOR_GATEWAY_PORT.
dotnet build stubs/Gateway/Gateway.vbproj -nologo -v q 2>&1 | grep -E " error |FAILED" | sort -u
for try in 1 2 3 4 5; do
  port=$((20000 + RANDOM % 20000))
  (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && continue
  mono stubs/Gateway/bin/Debug/net48/Gateway.exe $port >/dev/null 2>&1 & gateway=$!
  for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.1; done
  kill -0 $gateway 2>/dev/null && break
done
export GARVOLOR_GATEWAY_PORT=$port
runner=$(ls -d ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48 2>/dev/null)
reg=$(mktemp -d); cp -r stubs/registry/. "$reg/"
export MONO_REGISTRY_PATH="$reg" MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
  d=77; while [ -e /tmp/.X$d-lock ]; do d=$((d + 1)); done
  Xvfb :$d -screen 0 1280x1024x24 >/dev/null 2>&1 & xvfb=$!
  export DISPLAY=:$d; sleep 1
  # A window manager, as on a desktop: minimizing a window needs one.
  command -v openbox >/dev/null && { openbox >/dev/null 2>&1 & wm=$!; sleep 1; }
fi
mono "$runner/xunit.console.exe" "$out/GarvoLor.Tests.dll" -noshadow -parallel none ${TESTS_FILTER:-} 2>&1 | tee "$log"
[ -n "${wm:-}" ] && kill "$wm" 2>/dev/null
[ -n "${xvfb:-}" ] && kill "$xvfb" 2>/dev/null
[ -n "${gateway:-}" ] && kill "$gateway" 2>/dev/null
rm -rf "$reg"
line=$(grep -E "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+" "$log" | tail -1)
total=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); errors=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
failed=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/'); skipped=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
if [ -z "$line" ]; then echo "0 passed, 1 failed"; exit 1; fi
passed=$((total - failed - skipped)); failed=$((failed + errors))
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
