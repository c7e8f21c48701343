#!/usr/bin/env bash
# Builds and starts the site on http://127.0.0.1:8080: PostgreSQL, fastcgi-mono-server4 for src/
# and nginx, with their output in run/. "bash start.sh stop" stops them; "bash start.sh test"
# starts them, runs the tests and stops them.
set -euo pipefail
cd "$(dirname "$0")"
cluster="$(ls /etc/postgresql) main"
stop() {
    [ -f run/nginx.pid ] && kill "$(cat run/nginx.pid)" || true
    [ -f run/mono.pid ] && kill "$(cat run/mono.pid)" && rm run/mono.pid || true
    pg_ctlcluster $cluster stop || true
}
if [ "${1:-}" = stop ]; then stop; exit; fi
mkdir -p run
dotnet build src/App.vbproj
(cd src && npm install --no-save --no-audit --no-fund fusioncharts@4.2.2)
pg_ctlcluster $cluster start || true
runuser -u postgres -- psql -q -c "CREATE ROLE ipdashboard LOGIN PASSWORD 'ipdashboard'" 2>/dev/null || true
runuser -u postgres -- createdb -O ipdashboard ipdashboard 2>/dev/null || true
PGPASSWORD=ipdashboard psql -q -h 127.0.0.1 -U ipdashboard ipdashboard -f src/App_Data/schema.sql
fastcgi-mono-server4 /applications=/:src /socket=tcp:127.0.0.1:9000 > run/mono.log 2>&1 &
echo $! > run/mono.pid
nginx -p "$PWD/" -c nginx.conf -e run/nginx-error.log
for i in $(seq 60); do curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx && break; sleep 1; done
echo "Serving http://127.0.0.1:8080/IP/IPGraph.aspx"
if [ "${1:-}" = test ]; then
    trap stop EXIT
    dotnet test tests
fi
