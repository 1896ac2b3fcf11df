#!/bin/bash
# Prepares PostgreSQL, builds, and serves the application with fastcgi-mono-server4 behind nginx on
# 127.0.0.1:$PORT (default 8080). Run from anywhere; ./start.sh stop ends the servers.
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
PORT=${PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9001}
RUN=$ROOT/.run
mkdir -p "$RUN" "$ROOT/App_Data"

for pidfile in "$RUN/nginx.pid" "$RUN/fastcgi.pid"; do
    [ -f "$pidfile" ] && kill "$(cat "$pidfile")" 2>/dev/null || true
    rm -f "$pidfile"
done
[ "${1:-}" = stop ] && exit 0

# Database: Debian's cluster, the laundry role and database, schema and stand-in data.
pg_ctlcluster 15 main start 2>/dev/null || true
psql_su() { runuser -u postgres -- psql -v ON_ERROR_STOP=1 -q "$@"; }
psql_su -tc "SELECT 1 FROM pg_roles WHERE rolname = 'laundry'" | grep -q 1 ||
    psql_su -c "CREATE ROLE laundry LOGIN PASSWORD 'laundry'"
psql_su -tc "SELECT 1 FROM pg_database WHERE datname = 'laundry'" | grep -q 1 ||
    psql_su -c "CREATE DATABASE laundry OWNER laundry"
export PGPASSWORD=laundry PGOPTIONS="-c client_min_messages=warning"
psql -v ON_ERROR_STOP=1 -q -h 127.0.0.1 -U laundry laundry -f "$ROOT/db/schema.sql" -f "$ROOT/stubs/seed.sql"

dotnet build "$ROOT/src/App.vbproj" -nologo -v q

cat > "$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
    include /etc/nginx/mime.types;
    access_log off;
    client_body_temp_path $RUN; fastcgi_temp_path $RUN; proxy_temp_path $RUN;
    server {
        listen 127.0.0.1:$PORT;
        root $ROOT;
        location /javascript/ { alias /usr/share/javascript/; }
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
        }
    }
}
CONF
nginx -c "$RUN/nginx.conf"

PATH="$ROOT/stubs:$PATH" MONO_IOMAP=all setsid fastcgi-mono-server4 /applications=/:"$ROOT" \
    /socket=tcp:127.0.0.1:$FCGI_PORT /printlog=false > "$RUN/fastcgi.log" 2>&1 < /dev/null &
echo $! > "$RUN/fastcgi.pid"

for _ in $(seq 1 120); do
    if curl -fs -o /dev/null "http://127.0.0.1:$PORT/stubs/CallingPage.aspx"; then
        echo "Serving: http://127.0.0.1:$PORT/stubs/CallingPage.aspx?UserCode=U01&HoCode=HO1"
        exit 0
    fi
    sleep 1
done
echo "The server did not answer; see $RUN/fastcgi.log" >&2
exit 1
