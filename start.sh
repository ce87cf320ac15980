#!/usr/bin/env bash
# Starts the product setting page on http://127.0.0.1:8080/productsetting.aspx:
# MariaDB with the pos database, the build, fastcgi-mono-server4 and nginx.
set -e
cd "$(dirname "$0")"
if ! mariadb-admin ping >/dev/null 2>&1; then
    service mariadb start >/dev/null
fi
mariadb -e "CREATE DATABASE IF NOT EXISTS pos CHARACTER SET utf8mb4;
    CREATE USER IF NOT EXISTS 'pos'@'localhost' IDENTIFIED BY 'pos';
    GRANT ALL ON pos.* TO 'pos'@'localhost';"
mariadb pos < db/schema.sql
dotnet build src/App.vbproj -nologo -v q
pkill -f fastcgi-mono-server4 && while pgrep -f fastcgi-mono-server4 >/dev/null; do sleep 1; done
nohup fastcgi-mono-server4 /applications=/:"$PWD/src/" /socket=tcp:127.0.0.1:9000 >/tmp/productsetting-mono.log 2>&1 &
nginx -p "$PWD/" -c nginx.conf -s stop 2>/dev/null && while [ -f /tmp/productsetting-nginx.pid ]; do sleep 1; done
nginx -p "$PWD/" -c nginx.conf
for i in $(seq 60); do
    curl -sf -o /dev/null http://127.0.0.1:8080/productsetting.aspx && exit 0
    sleep 2
done
echo "the page did not answer; see /tmp/productsetting-mono.log" >&2
exit 1
