#!/usr/bin/env bash
# Builds every part and runs every test under Mono: the serial-line tests through the pty shim,
# GraphTools under a virtual display.
set -e
cd "$(dirname "$0")"
dotnet build Sensors.slnx -nologo -v q
export MONO_IOMAP=all LD_PRELOAD=$PWD/stubs/ptyshim.so
results=$(mktemp)
status=0
xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
  tests/SensorTests/bin/Debug/net48/SensorTests.dll tests/USB2IICTests/bin/Debug/net48/USB2IICTests.dll \
  -parallel none -xml "$results" "$@" || status=$?
echo "$(grep -o 'result="Pass"' "$results" | wc -l) passed, $(grep -o 'result="Fail"' "$results" | wc -l) failed"
exit $status
