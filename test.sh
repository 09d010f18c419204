#!/usr/bin/env bash
# Builds the program and the tests, then runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/DockingE2.Tests/DockingE2.Tests.vbproj -nologo -v q
export MONO_IOMAP=all
stubs/hosts.sh   # the printer and mail server stand-ins some tests use
# an SDM-2012 cradle stand-in on /dev/ttyUSB90, registered in a registry of the tests' own
export MONO_REGISTRY_PATH=/tmp/dockinge2-test-registry CRADLESIM_DIR=/tmp/dockinge2-test-sim
rm -rf "$MONO_REGISTRY_PATH"; mkdir -p "$MONO_REGISTRY_PATH"
stubs/start-cradle.sh SDM-2012 90 >/dev/null
trap 'stubs/start-cradle.sh stop 90' EXIT
export LD_PRELOAD="$CRADLESIM_DIR/libptyshim.so /tmp/libgdipshim.so"
runner=$(ls ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe)
out=tests/DockingE2.Tests/bin/Debug/net48
set +e
xvfb-run -a mono "$runner" "$out/DockingE2.Tests.dll" --noresult --work="$out" | tee "$out/console.txt"
rc=${PIPESTATUS[0]}
set -e
# the plain closing line: "N passed, N failed"
sed -n 's/.*Test Count: [0-9]*, Passed: \([0-9]*\), Failed: \([0-9]*\).*/\1 passed, \2 failed/p' "$out/console.txt" | tail -1
exit $rc
