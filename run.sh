#!/usr/bin/env bash
# bash run.sh start: installs what is missing, builds, loads the database and serves the page.
# bash run.sh test: the same on a fresh database, then runs the tests and stops what it started.
set -euo pipefail
cd "$(dirname "$0")"
export PORT=${PORT:-8080}
dpkg -s mono-devel mono-fastcgi-server4 nginx-light postgresql >/dev/null 2>&1 || {
    apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel mono-fastcgi-server4 nginx-light postgresql; }
[ -d node_modules ] || npm install --no-audit --no-fund
dotnet build src/App.vbproj -o src/bin
stop() { [ -f /tmp/erdesk-nginx.pid ] && kill "$(cat /tmp/erdesk-nginx.pid)"; pkill -f "fastcgi-mono-server4.exe /applications=/:$PWD/src/" || true; }
stop || true
service postgresql start
sql() { runuser -u postgres -- psql -qXtc "$1"; }
[ "$1" = test ] && sql "DROP DATABASE IF EXISTS erdesk WITH (FORCE)"
[ -n "$(sql "SELECT 1 FROM pg_roles WHERE rolname = 'erdesk'")" ] || sql "CREATE ROLE erdesk LOGIN PASSWORD 'erdesk'"
if [ -z "$(sql "SELECT 1 FROM pg_database WHERE datname = 'erdesk'")" ]; then
    sql "CREATE DATABASE erdesk OWNER erdesk"
    PGPASSWORD=erdesk psql -h 127.0.0.1 -U erdesk -qX -v ON_ERROR_STOP=1 -f db/schema.sql erdesk
fi
sed "s|@ROOT@|$PWD|g; s|@PORT@|$PORT|g" nginx.conf > /tmp/erdesk-nginx.conf
setsid fastcgi-mono-server4 "/applications=/:$PWD/src/" /socket=tcp:127.0.0.1:9000 > /tmp/erdesk-fastcgi.log 2>&1 &
nginx -c /tmp/erdesk-nginx.conf
url="http://127.0.0.1:$PORT/PendingERMedicines.aspx?VisitNo=V1001&pt_no=P1001&DoCode=D01"
for i in $(seq 60); do curl -fs -o /dev/null "$url" && break; sleep 2; done
if [ "$1" = test ]; then
    trap 'stop; service postgresql stop' EXIT
    dotnet test tests/Tests.vbproj
else
    echo "The page for a seeded visit: $url"
fi
