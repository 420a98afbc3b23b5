#!/usr/bin/env bash
# Builds the add-in, the stand-ins and the tests, then runs the tests under Mono on a virtual display.
# Extra arguments go to the xunit runner, e.g. ./test.sh -class RiverCensus.Tests.CoreRulesTests
set -u
cd "$(dirname "$0")"
out=tests/bin/Debug/net48
if ! flock /tmp/build.lock dotnet build tests/RiverCensus.Tests.vbproj -nologo -v q -clp:ErrorsOnly; then
  echo "build failed"; echo "0 passed, 1 failed"; exit 1
fi
runner=$(cat "$out/xunit.console.path")
tmp=$(mktemp -d)
trap 'rm -rf "$tmp"' EXIT
mkdir -p "$tmp/registry" "$tmp/appdata"
MONO_IOMAP=all MONO_REGISTRY_PATH="$tmp/registry" XDG_CONFIG_HOME="$tmp/appdata" PATH="$PWD/stubs/bin:$PATH" \
  timeout 2400 xvfb-run -a -s "-screen 0 1280x1024x24" \
  mono "$runner" "$out/RiverCensus.Tests.dll" -noshadow -appdomains denied -parallel none -nocolor -xml "$tmp/results.xml" "$@"
rc=$?
count() { grep -o '<assembly [^>]*' "$tmp/results.xml" 2>/dev/null | sed -n "s/.* $1=\"\([0-9]*\)\".*/\1/p" | awk '{s+=$1} END {print s+0}'; }
passed=$(count passed); failed=$(( $(count failed) + $(count errors) ))
passed=${passed:-0}; failed=${failed:-0}
if [ "$rc" -ne 0 ] && [ "$failed" -eq 0 ]; then failed=1; fi    # the runner itself failed
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
