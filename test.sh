#!/usr/bin/env bash
# Builds everything (both parts, the example, the stand-ins in stubs/ and the tests), then runs
# the tests under Mono on a display of their own (Xvfb) with a system tray (trayer).
set -euo pipefail
cd "$(dirname "$0")"

dotnet build tests/SyraRix.Tests/SyraRix.Tests.vbproj -nologo -v q
dotnet build 002_ValtatiaRodinbellS8600/example/S8600Example.vbproj -nologo -v q

packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
results=$(mktemp -d)

display=:$((90 + RANDOM % 9))
Xvfb "$display" -screen 0 1280x1024x24 -nolisten tcp >/dev/null 2>&1 &
xvfb=$!
trap 'kill $xvfb $tray 2>/dev/null || true; rm -rf "$results"' EXIT
export DISPLAY=$display
sleep 1
trayer --edge top --align left --widthtype pixel --width 100 --heighttype pixel --height 24 >/dev/null 2>&1 &
tray=$!
sleep 1

# Paths in the settings use backslashes; serial lines are pty pairs (stubs/modemlines).
export MONO_IOMAP=all LD_PRELOAD=$PWD/stubs/modemlines/libmodemlines.so
status=0
mono "$runner" tests/SyraRix.Tests/bin/Debug/net48/SyraRix.Tests.dll -noshadow -xml "$results/results.xml" || status=$?
unset LD_PRELOAD

# The runner writes its results when every test has run; a crash of Mono after that, on the
# way out, is reported but the results decide.
if [ ! -s "$results/results.xml" ]; then
    echo "no test results (the runner ended with status $status)"
    exit 1
fi
[ "$status" -lt 128 ] || echo "note: Mono ended with status $status after writing the results"
total=$(grep -o 'total="[0-9]*"' "$results/results.xml" | head -1 | grep -o '[0-9]*')
failed=$(grep -o 'failed="[0-9]*"' "$results/results.xml" | head -1 | grep -o '[0-9]*')
errors=$(grep -o 'errors="[0-9]*"' "$results/results.xml" | head -1 | grep -o '[0-9]*')
skipped=$(grep -o 'skipped="[0-9]*"' "$results/results.xml" | head -1 | grep -o '[0-9]*')
echo "$((total - failed - skipped)) passed, $failed failed, $skipped skipped"
[ "$failed" -eq 0 ] && [ "$errors" -eq 0 ] && [ "$total" -gt 0 ]
