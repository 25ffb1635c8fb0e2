#!/usr/bin/env bash
# Stops what start.sh started: nginx, the FastCGI server, PostgreSQL and MariaDB (when installed).
cd "$(dirname "$0")"
OUT=$(pwd)/out
[ -f "$OUT/nginx/nginx.pid" ] && nginx -p "$OUT/nginx" -c "$OUT/nginx/nginx.conf" -s stop 2>/dev/null
[ -f "$OUT/fastcgi.pid" ] && kill "$(cat "$OUT/fastcgi.pid")" 2>/dev/null && rm -f "$OUT/fastcgi.pid"
pg_ctlcluster "$(ls /usr/lib/postgresql | sort -n | tail -1)" main stop 2>/dev/null
[ -x /etc/init.d/mariadb ] && /etc/init.d/mariadb stop >/dev/null 2>&1
exit 0
