#!/usr/bin/env bash
# Builds everything, starts the site on 127.0.0.1 for the tests, runs them and stops the site.
set -euo pipefail
cd "$(dirname "$0")"
export PORT=${PORT:-8080}
dotnet build tests/Tests.vbproj -nologo -v q
./start.sh & site=$!
trap 'kill $site' EXIT
for attempt in $(seq 60); do curl -s -o /dev/null "http://127.0.0.1:$PORT/signin.aspx" && break; sleep 2; done
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Tests.dll
