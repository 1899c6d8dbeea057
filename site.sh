#!/usr/bin/env bash
# UI.OffSet.Web: ./site.sh test   starts the services, builds and runs the tests, stops the services,
#                                 prints "N passed, N failed"
#                ./site.sh start  starts the site for use and prints the address of FrmOffSetV1
#                ./site.sh stop   stops what start started
# Services: PostgreSQL 15 on 127.0.0.1:54329 (data in /tmp/uioffset-pg, where the postgres user can reach it), the SQL Server stand-in on 14330,
# fastcgi-mono-server4 on 9190, nginx on 127.0.0.1:8080. Logs and pid files go to .run/.
set -euo pipefail
shopt -s nullglob
cd "$(dirname "$0")"
ROOT=$(pwd)
XUNIT=$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
PGBIN=/usr/lib/postgresql/15/bin
PGDATA=/tmp/uioffset-pg
PSQL="psql -h 127.0.0.1 -p 54329 -U postgres -v ON_ERROR_STOP=1 -q"
export PGOPTIONS="-c client_min_messages=warning"

as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

# wait_for <name> <log> <command...>: retries the command for up to two minutes
wait_for() {
    local name=$1 log=$2; shift 2
    for _ in $(seq 240); do "$@" >/dev/null 2>&1 && return 0; sleep 0.5; done
    echo "$name did not come up; $log says:" >&2; tail -20 "$log" >&2; return 1
}

site_answers() (
    exec 3<>/dev/tcp/127.0.0.1/8080 && printf 'GET / HTTP/1.0\r\n\r\n' >&3 && head -1 <&3 | grep -vq ' 50[234] '
)

stop_pid() {
    [ -f "$1" ] || return 0
    local pid; pid=$(cat "$1")
    kill "$pid" 2>/dev/null || true
    for _ in $(seq 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.2; done
    kill -9 "$pid" 2>/dev/null || true
    rm -f "$1"
}

stop() {
    stop_pid .run/nginx.pid
    stop_pid .run/fastcgi.pid
    stop_pid .run/standin.pid
    if [ -f "$PGDATA/postmaster.pid" ]; then as_pg $PGBIN/pg_ctl -D "$PGDATA" -m fast stop >/dev/null 2>&1 || true; fi
}

start() {
    stop
    mkdir -p .run/nginx-tmp
    if [ ! -f "$PGDATA/PG_VERSION" ]; then
        mkdir -p "$PGDATA"
        if [ "$(id -u)" = 0 ]; then chown postgres: "$PGDATA"; fi
        as_pg $PGBIN/initdb -D "$PGDATA" -A trust -U postgres -E UTF8 --locale=C.UTF-8 >.run/initdb.log
    fi
    as_pg $PGBIN/pg_ctl -D "$PGDATA" -l "$PGDATA/server.log" -w \
        -o "-p 54329 -k /tmp -c listen_addresses=127.0.0.1" start >/dev/null
    $PSQL -d postgres -tAc "select 1 from pg_database where datname = 'offset'" | grep -q 1 ||
        $PSQL -d postgres -c 'create database "offset"'

    dotnet build stubs/SqlServerStandIn -c Release -o .run/standin -nologo -v q
    TDS_PORT=14330 PG_CONNECTION="Host=127.0.0.1;Port=54329;Username=postgres;Database=offset" \
        nohup dotnet .run/standin/SqlServerStandIn.dll </dev/null >.run/standin.log 2>&1 &
    echo $! >.run/standin.pid
    wait_for "The SQL Server stand-in" .run/standin.log grep -qi listening .run/standin.log

    for f in src/App_Data/*.sql; do $PSQL -d offset -f "$f"; done

    dotnet build src/UIOffSetWeb.vbproj -nologo -v q
    MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:9190 \
        /logfile="$ROOT/.run/fastcgi.log" </dev/null >.run/fastcgi.out 2>&1 &
    echo $! >.run/fastcgi.pid
    nginx -p "$ROOT/" -c host/nginx.conf </dev/null >.run/nginx.out 2>&1
    wait_for "The site" .run/fastcgi.out site_answers
}

run_tests() {
    local out=.run/xunit.txt rc=0
    mkdir -p .run
    # Mono may hang when xunit unloads the tests' AppDomain (its timer thread dies on the abort),
    # after the tests have run: such a run is stopped after five minutes and run once more.
    for _ in 1 2; do
        rc=0
        timeout -k 10 300 mono "$XUNIT" tests/bin/Debug/net48/Tests.dll -noshadow 2>&1 | tee $out || rc=$?
        [ "$rc" = 124 ] || [ "$rc" = 137 ] || break
        echo "The test runner hung; running the tests once more." >&2
    done
    local total failed errors
    total=$(sed -n 's/.*Total: \([0-9]*\),.*/\1/p' $out | tail -1)
    failed=$(sed -n 's/.*Failed: \([0-9]*\),.*/\1/p' $out | tail -1)
    errors=$(sed -n 's/.*Errors: \([0-9]*\),.*/\1/p' $out | tail -1)
    total=${total:-0}; failed=$(( ${failed:-0} + ${errors:-0} ))
    echo "$(( total - ${failed} )) passed, ${failed} failed"
    [ "$rc" = 0 ] && [ "$failed" = 0 ] && [ "$total" -gt 0 ]
}

case "${1:-}" in
    test) trap stop EXIT; start; dotnet build tests/Tests.vbproj -nologo -v q; run_tests ;;
    start) start; echo "The site is up at http://127.0.0.1:8080/OffSet/FrmOffSetV1.aspx (./site.sh stop stops it)" ;;
    stop) stop ;;
    *) echo "usage: $0 test|start|stop" >&2; exit 2 ;;
esac
