#!/usr/bin/env bash
# Installs, builds and serves the Indent Conversion page on Debian 12, as root.
#   bash run.sh start   PostgreSQL and the site on http://127.0.0.1:8080/ until Ctrl+C
#   bash run.sh test    the same, then the tests; stops everything and exits with their result
set -euo pipefail
cd "$(dirname "$(readlink -f "$0")")"
ROOT=$PWD
PGBIN=/usr/lib/postgresql/15/bin

PACKAGES="mono-devel mono-fastcgi-server4 nginx-light postgresql curl"
if ! dpkg -s $PACKAGES >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $PACKAGES
fi
npm ci --no-audit --no-fund
mkdir -p src/jqueryui/js .run
cp node_modules/jquery/dist/jquery.min.js src/jqueryui/js/
cp stubs/SignIn.aspx src/
dotnet build src/App.vbproj

DB=$(mktemp -d /tmp/pharmacy-db.XXXXXX)
chown postgres "$DB"
stop() {
    [ -f .run/nginx.pid ] && kill "$(cat .run/nginx.pid)" 2>/dev/null || true
    [ -n "${FCGI:-}" ] && kill "$FCGI" 2>/dev/null || true
    runuser -u postgres -- $PGBIN/pg_ctl -D "$DB/data" -m fast stop >/dev/null 2>&1 || true
    rm -rf "$DB"
}
trap stop EXIT
trap exit INT TERM
runuser -u postgres -- $PGBIN/initdb -D "$DB/data" -A trust >/dev/null
runuser -u postgres -- $PGBIN/pg_ctl -D "$DB/data" -l "$DB/log" -w \
    -o "-p 5433 -k $DB -c listen_addresses=127.0.0.1" start >/dev/null
psql -h 127.0.0.1 -p 5433 -U postgres -q -c "CREATE ROLE pharmacy LOGIN" -c "CREATE DATABASE pharmacy OWNER pharmacy"
psql -h 127.0.0.1 -p 5433 -U pharmacy -d pharmacy -q -v ON_ERROR_STOP=1 -f db/schema.sql

PATH=$ROOT/stubs:$PATH fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:9000 \
    >.run/fastcgi.log 2>&1 &
FCGI=$!
cat >.run/nginx.conf <<CONF
pid $ROOT/.run/nginx.pid;
error_log $ROOT/.run/nginx-error.log;
events {}
http {
    access_log off;
    client_body_temp_path $ROOT/.run;
    fastcgi_temp_path $ROOT/.run;
    server {
        listen 127.0.0.1:8080;
        root $ROOT/src;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF
nginx -c "$ROOT/.run/nginx.conf"
for i in $(seq 120); do
    curl -sf -o /dev/null http://127.0.0.1:8080/SignIn.aspx && break
    sleep 1
done

if [ "${1:-}" = test ]; then
    dotnet test tests/Tests.vbproj
else
    echo "Sign in at http://127.0.0.1:8080/SignIn.aspx (store S01, hospital H01); Ctrl+C stops."
    wait $FCGI
fi
