#!/usr/bin/env bash
# Starts the Monthly Summary Report: MariaDB with db/pos.sql, the build, fastcgi-mono-server4 for
# src/ and nginx on 127.0.0.1:8080. Run again, it restarts both servers.
set -e
cd "$(dirname "$0")"
mkdir -p run
pgrep -x mariadbd >/dev/null || service mariadb start >/dev/null
mysql -u root < db/pos.sql
dotnet build src/App.vbproj -nologo -v q
[ -f run/nginx.pid ] && kill "$(cat run/nginx.pid)" 2>/dev/null || true
pkill -f "fastcgi-mono-server4.exe.*--applications=/:$PWD/src" || true
sleep 1
nohup fastcgi-mono-server4 --applications=/:"$PWD/src" --socket=tcp:127.0.0.1:9000 > run/fastcgi.log 2>&1 &
nginx -p "$PWD/" -c nginx.conf
url=http://127.0.0.1:8080/MonthlySummaryReportInfo.aspx
# The first request compiles the markup; wait for it so that the page answers at once after this.
for i in $(seq 60); do curl -sf -o /dev/null "$url" && break; sleep 2; done
echo "$url"
