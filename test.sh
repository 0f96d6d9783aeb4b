#!/usr/bin/env bash
# Builds every project and runs every test (the database of 002 must be up: 002_ChangeSyohinAndPrice/db/start.sh).
set -euo pipefail
cd "$(dirname "$0")"
export ODBCSYSINI=$PWD/002_ChangeSyohinAndPrice/db ODBCINI=$PWD/002_ChangeSyohinAndPrice/db/odbc.ini MONO_IOMAP=all
xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" dotnet test All.sln -m:1 --blame-hang-timeout 10m
