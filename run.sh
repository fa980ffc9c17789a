#!/bin/bash
# The OP consultation page: ./run.sh test | start | stop (see README.md).
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$(pwd)
BUILD=$ROOT/build
SITE=$BUILD/site
export MONO_IOMAP=all

database() {
    if ! pg_lsclusters -h | grep -q online; then
        # a server stopped without a shutdown leaves its socket lock, which a reused PID keeps alive
        pgrep -x postgres > /dev/null || rm -f /var/run/postgresql/.s.PGSQL.5432.lock
        pg_ctlcluster 15 main start
    fi
    runuser -u postgres -- psql -qtAc "SELECT 1 FROM pg_roles WHERE rolname = 'emr'" | grep -q 1 ||
        runuser -u postgres -- psql -qc "CREATE ROLE emr LOGIN PASSWORD 'emr'"
    runuser -u postgres -- psql -qtAc "SELECT 1 FROM pg_database WHERE datname = 'emr'" | grep -q 1 ||
        runuser -u postgres -- psql -qc "CREATE DATABASE emr OWNER emr"
    PGPASSWORD=emr psql -q -h localhost -U emr -d emr -v ON_ERROR_STOP=1 -f db/schema.sql
}

site() {
    dotnet build src/App.vbproj -c Release -o "$BUILD/app"
    [ -f "$BUILD/npm/node_modules/jquery/dist/jquery.min.js" ] ||
        npm install --silent --no-save --prefix "$BUILD/npm" jquery@1.11.3
    mkdir -p "$SITE/bin" "$SITE/EMR" "$SITE/Script"
    cp "$BUILD"/app/*.dll "$SITE/bin/"
    cp src/web.config stubs/Login.aspx "$SITE/"
    cp src/OPConsultation.aspx src/EMR.asmx "$SITE/EMR/"
    cp src/Script/Summary.js "$SITE/Script/"
    cp "$BUILD/npm/node_modules/jquery/dist/jquery.min.js" "$SITE/Script/jquery-1.10.2.min.js"
}

start() {
    stop
    PATH=$ROOT/stubs:$PATH nohup fastcgi-mono-server4 /applications=/:"$SITE"/ /socket=tcp:127.0.0.1:9000 \
        > "$BUILD/fastcgi.log" 2>&1 &
    echo $! > "$BUILD/fastcgi.pid"
    mkdir -p "$BUILD/tmp"
    nginx -p "$BUILD/" -c "$ROOT/host/nginx.conf"
    for _ in $(seq 60); do
        curl -sf -o /dev/null http://127.0.0.1:8080/Script/Summary.js && return 0
        sleep 1
    done
    echo "the host did not answer; see $BUILD/fastcgi.log" >&2
    return 1
}

stop() {
    [ -f "$BUILD/nginx.pid" ] && kill "$(cat "$BUILD/nginx.pid")" 2> /dev/null || true
    [ -f "$BUILD/fastcgi.pid" ] && kill "$(cat "$BUILD/fastcgi.pid")" 2> /dev/null || true
    rm -f "$BUILD/nginx.pid" "$BUILD/fastcgi.pid"
}

case "${1:-}" in
    test)
        database
        site
        start
        trap stop EXIT
        dotnet test tests/App.Tests.vbproj
        ;;
    start)
        database
        site
        start
        echo "open http://127.0.0.1:8080/EMR/OPConsultation.aspx?pt_no=1001&VisitNo=1&DoCode=D01&CvSlNo=1&VisitDate=15/12/2026"
        ;;
    stop) stop ;;
    *) echo "usage: $0 test | start | stop" >&2; exit 2 ;;
esac
