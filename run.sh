#!/usr/bin/env bash
# ./run.sh test: install, build, start on a fresh database, run the tests, stop.
# ./run.sh start: install, build, start (the database stays in .run/sysdata.db); Ctrl-C stops.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
RUN=$ROOT/.run
WEB_PORT=${WEB_PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
DB_PORT=$(sed -n 's/.*Data Source=127\.0\.0\.1,\([0-9]*\);.*/\1/p' src/Web.config)
PACKAGES="mono-devel mono-fastcgi-server4 nginx-light libmono-sqlite4.0-cil libmono-i18n-cjk4.0-cil"

install() {
    local missing=""
    for p in $PACKAGES; do dpkg -s "$p" > /dev/null 2>&1 || missing="$missing $p"; done
    if [ -n "$missing" ]; then
        apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q $missing
    fi
}

build() {
    for project in src/UISystemDataWeb.vbproj stubs/SqlServer/SqlServer.vbproj "$@"; do
        dotnet build -nologo -v q -clp:"NoSummary;ErrorsOnly" "$project"
    done
}

wait_port() {
    for _ in $(seq 240); do
        (echo > "/dev/tcp/127.0.0.1/$1") 2> /dev/null && return 0
        sleep 0.5
    done
    echo "nothing answers on port $1; see $RUN/*.log" >&2
    return 1
}

# Starts the SQL Server stand-in on database file $1, then fastcgi-mono-server4 and nginx.
start() {
    mkdir -p "$RUN"
    PIDS=""
    trap 'kill $PIDS 2> /dev/null || true' EXIT
    trap 'exit 130' INT TERM
    mono stubs/SqlServer/bin/SqlServer.exe "$1" src/schema.sql "$DB_PORT" > "$RUN/sqlserver.log" 2>&1 &
    PIDS="$!"
    fastcgi-mono-server4 /applications=/:"$ROOT/src/" /socket=tcp:127.0.0.1:"$FCGI_PORT" > "$RUN/fastcgi.log" 2>&1 &
    PIDS="$PIDS $!"
    sed -e "s|@RUN@|$RUN|g; s|@ROOT@|$ROOT|g; s|@WEB_PORT@|$WEB_PORT|g; s|@FCGI_PORT@|$FCGI_PORT|g" nginx.conf > "$RUN/nginx.conf"
    nginx -c "$RUN/nginx.conf" > "$RUN/nginx.log" 2>&1 &
    PIDS="$PIDS $!"
    wait_port "$DB_PORT" && wait_port "$FCGI_PORT" && wait_port "$WEB_PORT"
}

case "${1:-}" in
    test)
        install
        build tests/UISystemDataTests.vbproj
        rm -f "$RUN/test.db"
        start "$RUN/test.db"
        export SYSDATA_URL="http://127.0.0.1:$WEB_PORT/"
        packages=$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')
        set +e
        mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/UISystemDataTests.dll | tee "$RUN/tests.log"
        rc=${PIPESTATUS[0]}
        sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$RUN/tests.log" |
            { read -r total errors failed skipped || true; echo "$((${total:-0} - ${errors:-0} - ${failed:-0} - ${skipped:-0})) passed, $((${errors:-0} + ${failed:-0})) failed"; }
        exit "$rc"
        ;;
    start)
        install
        build
        start "$RUN/sysdata.db"
        echo "Sign in at http://127.0.0.1:$WEB_PORT/FrmLogin.aspx (seeded user admin, password admin); Ctrl-C stops."
        wait
        ;;
    *)
        echo "usage: ./run.sh test|start" >&2
        exit 2
        ;;
esac
