#!/bin/sh
# sh start.sh: installs, builds and starts the site; sh start.sh stop: stops it; sh start.sh test: starts, tests, stops.
cd "$(dirname "$0")"
if [ "$1" = stop ]; then kill $(cat .pids); pg_ctlcluster 15 main stop; rm .pids; exit; fi
set -e
dpkg -s mono-devel mono-fastcgi-server4 nginx-light >/dev/null 2>&1 || { apt-get update; apt-get install -y mono-devel mono-fastcgi-server4 nginx-light; }
dotnet build src
pg_ctlcluster 15 main start || true
su postgres -c "psql -c \"CREATE ROLE emr LOGIN PASSWORD 'emr'\"; createdb -O emr emr" 2>/dev/null || true
PGPASSWORD=emr psql -q -h 127.0.0.1 -U emr -f src/OpConsult.sql emr
ln -sf ../stubs/Login.aspx src/Login.aspx
PATH=$PWD/stubs:$PATH fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:9001 >.fastcgi.log 2>&1 &
echo $! >.pids
nginx -p $PWD -c stubs/nginx.conf &
echo $! >>.pids
for i in $(seq 60); do curl -sf -o /dev/null http://127.0.0.1:8080/Scripts/Common.js && break; sleep 1; done
echo "Open http://127.0.0.1:8080/SpecialComments.aspx?DoCode=D1&VisitNo=1&pt_no=P1&VisitDate=15/12/2026"
[ "$1" = test ] || exit 0
set +e
dotnet test tests; rc=$?
sh start.sh stop
exit $rc
