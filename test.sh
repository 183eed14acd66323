#!/usr/bin/env bash
# Builds and runs the tests against the site and its database: starts the site (start.sh) when it is not
# running and then stops it again. Loads tests/data.sql, which empties the laundry tables first.
set -euo pipefail
cd "$(dirname "$0")"
curl -sf -o /dev/null http://127.0.0.1:8080/SignIn.aspx && running=yes || running=no
bash start.sh
[ "$running" = yes ] || trap 'bash start.sh stop' EXIT
PGPASSWORD=laundry psql -q -h 127.0.0.1 -U laundry -d laundry -v ON_ERROR_STOP=1 -f tests/data.sql
dotnet build -nologo -v q tests/Tests.vbproj
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Tests.dll
