#!/bin/bash
# Installs what is missing, prepares the database, builds and serves the page on http://127.0.0.1:8080/.
set -e
cd "$(dirname "$0")"
root=$(pwd)
mkdir -p run

if ! command -v mono >/dev/null || ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends mono-complete mono-fastcgi-server4 nginx-light
fi

# A server killed with an earlier session can leave its socket lock naming a PID that is no live postgres; it blocks the start.
lock=/var/run/postgresql/.s.PGSQL.5432.lock
[ -f "$lock" ] && ! grep -qa postgres "/proc/$(head -1 "$lock")/cmdline" 2>/dev/null && rm -f "$lock"
pg_ctlcluster 15 main start 2>/dev/null || pg_ctlcluster 15 main status >/dev/null
runuser -u postgres -- psql -tAc "SELECT 1 FROM pg_roles WHERE rolname = 'cas'" | grep -q 1 ||
    runuser -u postgres -- psql -c "CREATE ROLE cas LOGIN PASSWORD 'cas'"
runuser -u postgres -- psql -tAc "SELECT 1 FROM pg_database WHERE datname = 'cas'" | grep -q 1 ||
    runuser -u postgres -- psql -c "CREATE DATABASE cas OWNER cas"
PGPASSWORD=cas psql -q -h 127.0.0.1 -U cas -d cas -f src/App_Data/CentralLinePatients.sql

npm install --no-audit --no-fund
mkdir -p src/Scripts src/CSS
cp node_modules/jquery/jquery.js src/Scripts/jquery-1.9.1.js
cp node_modules/php-date-formatter/js/php-date-formatter.min.js node_modules/jquery-datetimepicker/build/jquery.datetimepicker.min.js src/Scripts/
cp node_modules/jquery-datetimepicker/jquery.datetimepicker.css src/CSS/

dotnet build src/App.vbproj

[ -f run/nginx.pid ] && kill "$(cat run/nginx.pid)" 2>/dev/null || true
[ -f run/fastcgi.pid ] && kill "$(cat run/fastcgi.pid)" 2>/dev/null || true
sleep 1
PATH="$root/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9123 \
    > run/fastcgi.log 2>&1 < /dev/null &
echo $! > run/fastcgi.pid
nginx -p "$root/" -c conf/nginx.conf -e run/nginx-error.log

url="http://127.0.0.1:8080/NS/CentralLinePatientList.aspx?Pt_No=P1001&IpNo=IP2001&Form=NS&DoCode=D01"
for i in $(seq 1 120); do
    curl -sf -o /dev/null "$url" && break
    sleep 1
done
curl -sf -o /dev/null "$url"
echo "Open: $url"
