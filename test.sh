#!/usr/bin/env bash
# Builds the program and the tests, then runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/DockingE2.Tests/DockingE2.Tests.vbproj -nologo -v q
export MONO_IOMAP=all
stubs/hosts.sh   # the printer and mail server stand-ins some tests use
# cradle stand-ins on /dev/ttyUSB90-94, registered in a registry of the tests' own
export MONO_REGISTRY_PATH=/tmp/dockinge2-test-registry CRADLESIM_DIR=/tmp/dockinge2-test-sim
rm -rf "$MONO_REGISTRY_PATH"; mkdir -p "$MONO_REGISTRY_PATH"
n=90
for model in SDM-2012 SDM-E2 SDM-2009 SDM-CX2 SDM-03; do stubs/start-cradle.sh $model $n >/dev/null; n=$((n+1)); done
trap 'for n in 90 91 92 93 94; do stubs/start-cradle.sh stop $n; done' EXIT
export LD_PRELOAD="$CRADLESIM_DIR/libptyshim.so /tmp/libgdipshim.so"
runner=$(ls ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe)
out=tests/DockingE2.Tests/bin/Debug/net48
set +e
xvfb-run -a mono "$runner" "$out/DockingE2.Tests.dll" --noresult --timeout=180000 --labels=Before --work="$out" | tee "$out/console.txt"
rc=${PIPESTATUS[0]}
set -e
# the plain closing line: "N passed, N failed"
sed -n 's/.*Test Count: [0-9]*, Passed: \([0-9]*\), Failed: \([0-9]*\).*/\1 passed, \2 failed/p' "$out/console.txt" | tail -1
exit $rc
