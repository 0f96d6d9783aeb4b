#!/usr/bin/env bash
#***************************************************************************
# スクリプト名 ： start.sh
# 機能         ： 002 のデータベース (PostgreSQL 15) と T-SQL ゲートウェイの起動
# 備考         ： .ci/run、テスト、README の起動コマンドが共通で使う。
#                 PostgreSQL は 127.0.0.1:55432、ゲートウェイは 127.0.0.1:55433。
#                 ODBC の DSN (odbc.ini) はゲートウェイを指す。
#   使い方     ： start.sh           クラスタ作成(初回のみ)・起動・ゲートウェイ起動
#                 start.sh --reset   データベースを作り直し schema.sql, data.sql を読み込む
#                                    (読み込んだ後で schema.sql / data.sql が変わっていても作り直す)
#                 start.sh stop      ゲートウェイと PostgreSQL を停止
#***************************************************************************
set -euo pipefail

DB_DIR=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
ROOT=$(cd "$DB_DIR/../.." && pwd)
PGDATA=${DMC_PGDATA:-/tmp/dmc-pgdata}
RUN_DIR=${DMC_RUNDIR:-$PGDATA.run}
PG_PORT=${DMC_PGPORT:-55432}
GW_PORT=${DMC_GWPORT:-55433}
GW_PROJ=$ROOT/stubs/TsqlGateway/TsqlGateway.csproj
GW_EXE=$ROOT/stubs/TsqlGateway/bin/Release/net48/TsqlGateway.exe
# Debian の PostgreSQL 15 (PATH には入らない)
PG_BIN=${DMC_PGBIN:-/usr/lib/postgresql/15/bin}
[ -x "$PG_BIN/postgres" ] || PG_BIN=$(dirname "$(ls -d /usr/lib/postgresql/*/bin/postgres | sort -V | tail -1)")
# サンプルログイン: パスワードはログイン名 & FrmStart の PWD_ADD (FrmStart.vb 13行目)
PWD_ADD=$(sed -n 's/.*Const PWD_ADD As String = "\(.*\)".*/\1/p' "$ROOT/002_ChangeSyohinAndPrice/src/FrmStart.vb")
SAMPLE_LOGIN=dmcadmin
export PGOPTIONS="-c client_min_messages=warning"

# root では postgres を動かせないので postgres ユーザーで実行する
as_pg() {
    if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi
}
psql_su() { as_pg "$PG_BIN/psql" -X -q -h "$PGDATA" -p "$PG_PORT" -U postgres -v ON_ERROR_STOP=1 "$@"; }
gw_running() { [ -f "$RUN_DIR/gateway.pid" ] && grep -qa TsqlGateway "/proc/$(cat "$RUN_DIR/gateway.pid")/cmdline" 2>/dev/null; }
pg_running() { [ -f "$PGDATA/PG_VERSION" ] && as_pg "$PG_BIN/pg_ctl" -D "$PGDATA" status >/dev/null 2>&1; }

if [ "${1:-}" = stop ]; then
    if gw_running; then kill "$(cat "$RUN_DIR/gateway.pid")"; fi
    rm -f "$RUN_DIR/gateway.pid"
    if pg_running; then as_pg "$PG_BIN/pg_ctl" -D "$PGDATA" -m fast -w stop >/dev/null; fi
    echo "stopped"
    exit 0
fi
RESET=0
[ "${1:-}" = --reset ] && RESET=1

mkdir -p "$RUN_DIR"

#-- クラスタ作成 (初回のみ)
if [ ! -f "$PGDATA/PG_VERSION" ]; then
    mkdir -p "$PGDATA"
    [ "$(id -u)" = 0 ] && chown postgres: "$PGDATA"
    chmod 700 "$PGDATA"
    as_pg "$PG_BIN/initdb" -D "$PGDATA" -U postgres -E UTF8 --locale=C.UTF-8 \
        --auth-local=trust --auth-host=scram-sha-256 >"$RUN_DIR/initdb.log"
    # TCP は 127.0.0.1 のみ・パスワード必須、ソケットはクラスタのフォルダ内 (所有者のみ)
    cat >>"$PGDATA/postgresql.conf" <<EOF
listen_addresses = '127.0.0.1'
port = $PG_PORT
unix_socket_directories = '$PGDATA'
unix_socket_permissions = 0700
password_encryption = 'scram-sha-256'
EOF
fi

#-- PostgreSQL 起動
if ! pg_running; then
    as_pg "$PG_BIN/pg_ctl" -D "$PGDATA" -l "$PGDATA/server.log" -w -t 60 start >/dev/null
fi

#-- ロールとデータベース
# dmc: すべての所有者 (DMC For Access の DSN が使う)
# dmcadmin: サンプルログイン (DMC For SQLServer)。dmc のメンバーで、作るものは dmc の所有になる
psql_su -d postgres <<EOF
SELECT 'CREATE ROLE dmc LOGIN' WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'dmc') \gexec
SELECT 'CREATE ROLE $SAMPLE_LOGIN LOGIN' WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = '$SAMPLE_LOGIN') \gexec
ALTER ROLE dmc PASSWORD 'dmc';
ALTER ROLE $SAMPLE_LOGIN PASSWORD '$SAMPLE_LOGIN$PWD_ADD';
GRANT dmc TO $SAMPLE_LOGIN;
ALTER ROLE $SAMPLE_LOGIN SET role = 'dmc';
EOF

# 読み込み済みの schema.sql / data.sql と違えば (別のクローン・更新後) 作り直す
SQL_SUM=$({ cat "$DB_DIR"/schema.sql "$DB_DIR"/data.sql 2>/dev/null || true; } | sha256sum | cut -c1-64)
DB_EXISTS=$(psql_su -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = 'dmc'")
if [ "$RESET" = 1 ] || [ -z "$DB_EXISTS" ] || [ "$(cat "$RUN_DIR/loaded.sum" 2>/dev/null)" != "$SQL_SUM" ]; then
    psql_su -d postgres -c "DROP DATABASE IF EXISTS dmc WITH (FORCE)" -c "CREATE DATABASE dmc OWNER dmc TEMPLATE template0 ENCODING 'UTF8'"
    for f in schema.sql data.sql; do
        if [ -f "$DB_DIR/$f" ]; then
            as_pg "$PG_BIN/psql" -X -q -h "$PGDATA" -p "$PG_PORT" -U dmc -d dmc -v ON_ERROR_STOP=1 -f - <"$DB_DIR/$f" >/dev/null
        else
            echo "start.sh: $DB_DIR/$f がありません (読み込みを省略)" >&2
        fi
    done
    echo "$SQL_SUM" >"$RUN_DIR/loaded.sum"
fi

#-- ゲートウェイのビルド (必要なときだけ) と起動
if ! gw_running; then
    if [ ! -f "$GW_EXE" ] || [ -n "$(find "$ROOT/stubs/TsqlGateway" -name '*.cs' -newer "$GW_EXE" -print -quit)" ]; then
        dotnet build "$GW_PROJ" -c Release -nologo -v q >"$RUN_DIR/gateway-build.log" 2>&1 \
            || { cat "$RUN_DIR/gateway-build.log" >&2; exit 1; }
    fi
    # BACKUP DATABASE は pg_dump で行う: ソケット経由 (PGHOST) でセッションのユーザーとして接続
    PATH="$PG_BIN:$PATH" PGHOST="$PGDATA" setsid nohup mono "$GW_EXE" --listen "127.0.0.1:$GW_PORT" \
        --upstream "127.0.0.1:$PG_PORT" ${DMC_GATEWAY_VERBOSE:+--verbose} >"$RUN_DIR/gateway.log" 2>&1 </dev/null &
    echo $! >"$RUN_DIR/gateway.pid"
fi

#-- 両方が応答するまで待つ
for i in $(seq 1 60); do
    if "$PG_BIN/pg_isready" -q -h 127.0.0.1 -p "$PG_PORT" && "$PG_BIN/pg_isready" -q -h 127.0.0.1 -p "$GW_PORT"; then
        echo "PostgreSQL 127.0.0.1:$PG_PORT, gateway 127.0.0.1:$GW_PORT: ready"
        exit 0
    fi
    gw_running || { cat "$RUN_DIR/gateway.log" >&2; exit 1; }
    sleep 0.5
done
echo "start.sh: timed out waiting for PostgreSQL/gateway" >&2
exit 1
