#!/usr/bin/env bash
# H0807TS の準備: 足りないパッケージを入れ、ビルドし、ローカルの PostgreSQL を起動してスキーマを読み込む。
#   bash build.sh test   … テストを実行（Xvfb 上）。最後に「N passed, N failed」
#   bash build.sh start  … サンプルを読み込んでプログラムを起動（DISPLAY がなければ Xvfb 上）
set -euo pipefail
cd "$(dirname "$0")"
MODE=${1:-test}
PGPORT=5433
PGDIR=${H0807TS_PGDATA:-/tmp/h0807ts-pg}

need=()
for p in mono-complete xvfb xdotool postgresql fonts-ipafont-gothic poppler-utils poppler-data; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq --no-install-recommends "${need[@]}" >/dev/null
fi

# PostgreSQL（Oracle サーバーの代わり）をこの機械の 127.0.0.1:5433 に起動
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
if [ ! -f "$PGDIR/PG_VERSION" ]; then
  mkdir -p "$PGDIR" && chown postgres "$PGDIR"
  runuser -u postgres -- "$PGBIN/initdb" -D "$PGDIR" -A trust -U postgres -E UTF8 --locale=C >/dev/null
fi
if ! runuser -u postgres -- "$PGBIN/pg_ctl" -D "$PGDIR" status >/dev/null 2>&1; then
  runuser -u postgres -- "$PGBIN/pg_ctl" -D "$PGDIR" -w -l "$PGDIR/log" \
    -o "-p $PGPORT -k /tmp -c listen_addresses=127.0.0.1" start >/dev/null
fi
PSQL="psql -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p $PGPORT"
$PSQL -U postgres -d postgres -c "DROP DATABASE IF EXISTS h0807ts" \
  -c "DROP ROLE IF EXISTS h0807ts" -c "CREATE ROLE h0807ts LOGIN PASSWORD 'h0807ts'" \
  -c "CREATE DATABASE h0807ts OWNER h0807ts ENCODING 'UTF8'"
$PSQL -U h0807ts -d h0807ts -f src/schema.sql

export MONO_IOMAP=all
case "$MODE" in
  test)
    dotnet build tests/H0807TS.Tests.vbproj -nologo -v q -c Release >/tmp/h0807ts-build.log 2>&1 || { cat /tmp/h0807ts-build.log; exit 1; }
    cd tests/bin/Release/net48
    xvfb-run -a -s "-screen 0 1280x1024x24" mono H0807TS.Tests.exe
    ;;
  start)
    $PSQL -U h0807ts -d h0807ts -f stubs/sample.sql
    dotnet build src/H0807TS.vbproj -nologo -v q >/tmp/h0807ts-build.log 2>&1 || { cat /tmp/h0807ts-build.log; exit 1; }
    cd src/bin/Debug/net48 && mkdir -p CSV PDF
    if [ -n "${DISPLAY:-}" ]; then mono H0807TS.exe "${@:2}"; else xvfb-run -a -s "-screen 0 1280x1024x24" mono H0807TS.exe "${@:2}"; fi
    ;;
esac
