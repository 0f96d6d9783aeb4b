#!/usr/bin/env bash
# Builds every project and runs every test (the database of 002 must be up: 002_ChangeSyohinAndPrice/db/start.sh).
# The tests run at a fixed date inside the sample data's period (2026/11/01-2027/02/28), whatever the
# machine's date; the build keeps the real clock.
set -euo pipefail
cd "$(dirname "$0")"
export ODBCSYSINI=$PWD/002_ChangeSyohinAndPrice/db ODBCINI=$PWD/002_ChangeSyohinAndPrice/db/odbc.ini MONO_IOMAP=all
dotnet build All.sln -nologo -v q
faketime -f "@2026-12-15 10:00:00" xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" dotnet test All.sln --no-build -m:1 --blame-hang-timeout 10m
