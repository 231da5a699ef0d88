#!/usr/bin/env bash
# Builds everything, serves the site on its own port and runs the Visual Basic tests against it.
set -eu
cd "$(dirname "$0")"
export PORT=${TEST_PORT:-18080}
dotnet build tests/NetFlashGraphs.Tests.vbproj -nologo -v q
./start.sh &
site=$!
trap 'kill $site 2>/dev/null; wait' EXIT
export SITE_URL=http://127.0.0.1:$PORT/NetFlashGraphs/
for i in $(seq 120); do curl -sf -o /dev/null "${SITE_URL}Default.aspx" && break; sleep 1; done
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/NetFlashGraphs.Tests.dll
