#!/usr/bin/env bash
# Builds everything, serves the site on its own port and runs the Visual Basic tests against it.
set -eu
cd "$(dirname "$0")"
export PORT=${TEST_PORT:-18080}
dotnet build tests/NetFlashGraphs.Tests.vbproj -nologo -v q
# The tests' own page joins the site only while they run.
site=
trap 'kill $site 2>/dev/null; wait; rm -f 002_NetFlashGraphs/src/bin/Hooks.dll 002_NetFlashGraphs/src/Hooks.aspx' EXIT
dotnet build tests/Hooks/Hooks.vbproj -nologo -v q
mkdir -p 002_NetFlashGraphs/src/bin
cp tests/Hooks/bin/Debug/net48/Hooks.dll 002_NetFlashGraphs/src/bin/
cp tests/Hooks/Hooks.aspx 002_NetFlashGraphs/src/
./start.sh &
site=$!
export SITE_URL=http://127.0.0.1:$PORT/NetFlashGraphs/
for i in $(seq 120); do curl -sf -o /dev/null "${SITE_URL}Default.aspx" && break; sleep 1; done
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/NetFlashGraphs.Tests.dll
