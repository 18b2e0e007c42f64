#!/usr/bin/env bash
# Starts TelnoVel here: brings up the SQL Server stand-in and its Kerberos realm, builds the
# program and opens its window under Mono on the Xvfb display :99 (a screenshot of it:
# import -display :99 -window root shot.png).
set -euo pipefail
cd "$(dirname "$0")"
. stubs/sqlserver/start.sh
dotnet build src/TelnoVel.vbproj -nologo -v q
MONO_IOMAP=all xvfb-run -n "${TELNOVEL_DISPLAY:-99}" -s "-ac -screen 0 1280x1024x24" mono src/bin/Debug/net48/TelnoVel.exe
