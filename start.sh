#!/usr/bin/env bash
# Starts the laundry print site on http://127.0.0.1:8080/ (PostgreSQL, fastcgi-mono-server4 behind nginx);
# `bash start.sh stop` stops what it started.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD RUN=$PWD/.run
mkdir -p "$RUN"

if [ "${1:-}" = stop ]; then
    [ -f "$RUN/nginx.pid" ] && nginx -c "$RUN/nginx.conf" -s stop || true
    [ -f "$RUN/mono.pid" ] && kill "$(cat "$RUN/mono.pid")" || true
    [ -f "$RUN/pg" ] && pg_ctlcluster $(cat "$RUN/pg") stop || true
    rm -f "$RUN/mono.pid" "$RUN/pg"
    exit 0
fi

PACKAGES="mono-devel mono-fastcgi-server4 nginx-light postgresql"
if ! dpkg -s $PACKAGES >/dev/null 2>&1; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q $PACKAGES
fi

# PostgreSQL: the first cluster, the laundry role and database, and the schema when the database is new.
read -r PGVER PGCLUSTER PGSTATUS < <(pg_lsclusters -h | awk '{print $1, $2, $4; exit}')
if [ "$PGSTATUS" != online ]; then
    pg_ctlcluster "$PGVER" "$PGCLUSTER" start
    echo "$PGVER $PGCLUSTER" > "$RUN/pg"
fi
runuser -u postgres -- psql -q -c "CREATE ROLE laundry LOGIN PASSWORD 'laundry'" 2>/dev/null || true
if runuser -u postgres -- createdb -O laundry laundry 2>/dev/null; then
    PGPASSWORD=laundry psql -q -h 127.0.0.1 -U laundry -d laundry -v ON_ERROR_STOP=1 -f src/App_Data/schema.sql
fi

dotnet build -nologo -v q src/App.vbproj
dotnet build -nologo -v q stubs/Stubs.vbproj
ln -sf ../stubs/SignIn.aspx src/SignIn.aspx

if [ ! -f "$RUN/mono.pid" ] || ! kill -0 "$(cat "$RUN/mono.pid")" 2>/dev/null; then
    MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:9000 > "$RUN/mono.log" 2>&1 &
    echo $! > "$RUN/mono.pid"
fi
cat > "$RUN/nginx.conf" <<EOF
pid $RUN/nginx.pid;
error_log $RUN/nginx.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
        root $ROOT/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
EOF
[ -f "$RUN/nginx.pid" ] && kill -0 "$(cat "$RUN/nginx.pid")" 2>/dev/null || nginx -c "$RUN/nginx.conf"

for _ in $(seq 120); do
    curl -sf -o /dev/null http://127.0.0.1:8080/SignIn.aspx && { echo "Site: http://127.0.0.1:8080/LaundryPrint.aspx"; exit 0; }
    sleep 1
done
echo "The site did not answer; see $RUN/mono.log" >&2
exit 1
