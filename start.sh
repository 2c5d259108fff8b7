#!/usr/bin/env bash
# Builds the site and serves it on 127.0.0.1: MariaDB with the EMR database, Debian's
# mono-fastcgi-server4 for the ASP.NET pages and nginx in front of it.
#   ./start.sh        builds, starts and prints the page's URL
#   ./start.sh stop   stops what the start started
#   ./start.sh test   starts, runs the tests against the site and stops again
# PORT (8080) and FASTCGI_PORT (9000) are settings.
set -eu
cd "$(dirname "$0")"
export PORT=${PORT:-8080}
FASTCGI_PORT=${FASTCGI_PORT:-9000}
RUN=$PWD/.run
case "${1:-}" in
stop)
    [ -f "$RUN/nginx.pid" ] && nginx -p "$RUN" -c "$RUN/nginx.conf" -s stop
    [ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")"
    [ -f "$RUN/mariadb" ] && service mariadb stop
    rm -rf "$RUN"
    exit 0 ;;
test)
    "$0"
    trap '"$0" stop' EXIT
    dotnet test tests
    exit ;;
esac
mkdir -p "$RUN"
dotnet build src/App.vbproj
mysqladmin ping >/dev/null 2>&1 || { service mariadb start; touch "$RUN/mariadb"; }
mysql < src/App_Data/emr.sql
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:$FASTCGI_PORT > "$RUN/fastcgi.log" 2>&1 &
echo $! > "$RUN/fastcgi.pid"
sed "s|@RUN@|$RUN|; s|@SITE@|$PWD/src|; s|@PORT@|$PORT|; s|@FASTCGI_PORT@|$FASTCGI_PORT|" nginx.conf > "$RUN/nginx.conf"
nginx -p "$RUN" -c "$RUN/nginx.conf"
URL="http://127.0.0.1:$PORT/EMR/AntenatalSummary.aspx?pt_no=P1001&DoCode=DR01&Type=OP&VisitNo=1"
for i in $(seq 120); do curl -sf -o /dev/null "$URL" && break; sleep 1; done
echo "The Antenatal Summary page: $URL"
