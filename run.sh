#!/bin/bash
# Builds and serves the registration page on 127.0.0.1, and runs its tests.
#   ./run.sh start   build; start PostgreSQL (schema and seed loaded on first start), the FastCGI server and nginx
#   ./run.sh stop    stop the processes that start started
#   ./run.sh test    start, run the tests, stop
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
RUN="$ROOT/.run"
WEB_PORT=${WEB_PORT:-8080}
FCGI_PORT=9001
PG_PORT=5433
PG_BIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
# PostgreSQL runs as the postgres user when started by root, so its files live where that user can reach them.
PGDATA="/tmp/billing-registration-pg-$(printf %s "$ROOT" | cksum | cut -d ' ' -f 1)"
export MONO_IOMAP=all

as_pg() {
    if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi
}

start_db() {
    if [ ! -d "$PGDATA" ]; then
        mkdir -p "$PGDATA"
        [ "$(id -u)" = 0 ] && chown postgres "$PGDATA"
        as_pg "$PG_BIN/initdb" -D "$PGDATA" -A trust -U billing >/dev/null
    fi
    as_pg "$PG_BIN/pg_ctl" -D "$PGDATA" -l "$PGDATA/server.log" -w \
        -o "-p $PG_PORT -k $PGDATA -c listen_addresses=127.0.0.1" start >/dev/null
    if ! psql -h 127.0.0.1 -p $PG_PORT -U billing -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = 'billing'" | grep -q 1; then
        psql -h 127.0.0.1 -p $PG_PORT -U billing -d postgres -qc "CREATE DATABASE billing"
        psql -h 127.0.0.1 -p $PG_PORT -U billing -d billing -q -v ON_ERROR_STOP=1 -f "$ROOT/db/schema.sql"
    fi
}

start() {
    mkdir -p "$RUN"
    dotnet build "$ROOT/src/App.vbproj" -nologo -v quiet
    start_db
    PATH="$ROOT/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$ROOT/src/" \
        /socket=tcp:127.0.0.1:$FCGI_PORT /logfile="$RUN/fastcgi.log" >"$RUN/fastcgi.out" 2>&1 &
    echo $! >"$RUN/fastcgi.pid"
    mkdir -p "$RUN/nginx"
    cat >"$RUN/nginx.conf" <<CONF
daemon on;
pid $RUN/nginx.pid;
error_log $RUN/nginx/error.log;
events {}
http {
    access_log off;
    client_body_buffer_size 1m;
    fastcgi_max_temp_file_size 0;
    client_body_temp_path $RUN/nginx;
    fastcgi_temp_path $RUN/nginx;
    proxy_temp_path $RUN/nginx;
    uwsgi_temp_path $RUN/nginx;
    scgi_temp_path $RUN/nginx;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $ROOT/src;
        location / {
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
    nginx -c "$RUN/nginx.conf" -p "$RUN" -e "$RUN/nginx/error.log"
    for _ in $(seq 1 60); do
        curl -sf -o /dev/null "http://127.0.0.1:$WEB_PORT/Login.aspx" && break
        sleep 1
    done
    # The first request to the page compiles its markup; make it here rather than in a browser.
    curl -s -o /dev/null "http://127.0.0.1:$WEB_PORT/Billing/BillingNewRegistration.aspx" || true
    echo "Open http://127.0.0.1:$WEB_PORT/Billing/BillingNewRegistration.aspx"
}

stop() {
    [ -f "$RUN/nginx.pid" ] && nginx -c "$RUN/nginx.conf" -p "$RUN" -e "$RUN/nginx/error.log" -s quit 2>/dev/null || true
    if [ -f "$RUN/fastcgi.pid" ]; then
        kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
        rm -f "$RUN/fastcgi.pid"
    fi
    [ -f "$PGDATA/postmaster.pid" ] && as_pg "$PG_BIN/pg_ctl" -D "$PGDATA" -w stop -m fast >/dev/null || true
}

case "${1:-}" in
    start) start ;;
    stop) stop ;;
    test)
        trap stop EXIT
        start
        status=0
        WEB_URL="http://127.0.0.1:$WEB_PORT" DB_PORT=$PG_PORT dotnet test "$ROOT/tests/RegistrationTests/RegistrationTests.vbproj" \
            --nologo | tee "$RUN/test.log" || status=$?
        summary=$(grep -E "Failed: +[0-9]+, Passed: +[0-9]+" "$RUN/test.log" | tail -n 1)
        [ -n "$summary" ] && echo "$(sed -E 's/.*Passed: +([0-9]+).*/\1/' <<<"$summary") passed, $(sed -E 's/.*Failed: +([0-9]+).*/\1/' <<<"$summary") failed"
        exit $status
        ;;
    *) echo "usage: $0 start|stop|test" >&2; exit 2 ;;
esac
