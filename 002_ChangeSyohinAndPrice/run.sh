#!/usr/bin/env bash
# 商品切替単価変更ツールの起動: データベースとゲートウェイを起こし、ビルドしてプログラムのフォルダで起動する。
set -euo pipefail
HERE=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
bash "$HERE/db/start.sh"
dotnet build "$HERE/src/ChangeSyohinAndPrice.vbproj" -nologo -v q
cd "$HERE/src/bin/Debug/net48"
export ODBCSYSINI=${ODBCSYSINI:-$HERE/db} ODBCINI=${ODBCINI:-$HERE/db/odbc.ini} MONO_IOMAP=all LANG=ja_JP.UTF-8 FONTCONFIG_FILE=$HERE/fonts.conf
exec mono ChangeSyohinAndPrice.exe
