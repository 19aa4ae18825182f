#!/bin/bash
# Builds every part and runs every test under Mono (see README.md).
set -e -o pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
if [ -z "$DISPLAY" ]; then
  for n in $(seq 99 120); do
    [ -e /tmp/.X$n-lock ] && continue
    Xvfb :$n >/dev/null 2>&1 &
    XVFB=$!
    sleep 1
    kill -0 $XVFB 2>/dev/null && break
  done
  trap 'kill $XVFB 2>/dev/null; wait $XVFB 2>/dev/null' EXIT
  export DISPLAY=:$n
fi
projects=$(git ls-files '*.vbproj' '*.csproj' | sort)
for p in $projects; do
  dotnet build -c Release -nologo -v q "$p"
done
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
status=0
log=$(mktemp)
for p in $(git ls-files '*/tests/*.vbproj' '*/tests/*.csproj'); do
  dir=$(dirname "$p"); name=$(basename "${p%.*}")
  timeout 900 mono "$runner" "$dir/bin/Release/net48/$name.dll" | tee -a "$log" || status=1
done
awk '/Total: [0-9]+, Errors/ { gsub(",", ""); t += $3; e += $5; f += $7; s += $9 }
     END { printf "tests: %d passed, %d failed, %d skipped\n", t - e - f - s, e + f, s }' "$log"
rm -f "$log"
exit $status
