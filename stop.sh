#!/usr/bin/env bash
# Stops what start.sh started: nginx, the FastCGI server and PostgreSQL.
cd "$(dirname "$0")"
OUT=$(pwd)/out
[ -f "$OUT/nginx/nginx.pid" ] && nginx -p "$OUT/nginx" -c "$OUT/nginx/nginx.conf" -s stop 2>/dev/null
[ -f "$OUT/fastcgi.pid" ] && kill "$(cat "$OUT/fastcgi.pid")" 2>/dev/null && rm -f "$OUT/fastcgi.pid"
pg_ctlcluster "$(ls /usr/lib/postgresql | sort -n | tail -1)" main stop 2>/dev/null
exit 0
