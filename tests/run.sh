#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, brings up the SQL Server stand-in and its
# Kerberos realm, and runs every test under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
. stubs/sqlserver/start.sh
dotnet build tests/TelnoVel.Tests.vbproj -nologo -v q
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" \
  mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
  tests/bin/Debug/net48/TelnoVel.Tests.dll
