#!/usr/bin/env bash
# Starts the program: PostgreSQL (the database is created from db/schema.sql when it is missing),
# the site (built into out/site when it is not there yet) on mono-fastcgi-server4 behind nginx.
# Returns once http://127.0.0.1:8080/ answers (SITE_PORT, FASTCGI_PORT and DB_NAME change the
# defaults 8080, 9000 and etimetrack). ./stop.sh ends them.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$(pwd)
OUT=$ROOT/out
SITE=$OUT/site
DB_NAME=${DB_NAME:-etimetrack}
SITE_PORT=${SITE_PORT:-8080}
FASTCGI_PORT=${FASTCGI_PORT:-9000}
DB_USER=etime
DB_PASSWORD=etime
mkdir -p "$OUT/logs" "$OUT/nginx"

# PostgreSQL
PGVER=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_ctlcluster "$PGVER" main start 2>/dev/null || true
for i in $(seq 1 30); do pg_isready -q -h 127.0.0.1 && break; sleep 1; done
su postgres -c "psql -tAc \"select 1 from pg_roles where rolname='$DB_USER'\"" | grep -q 1 ||
  su postgres -c "psql -q -c \"create role $DB_USER login password '$DB_PASSWORD' createdb\""
if ! su postgres -c "psql -tAc \"select 1 from pg_database where datname='$DB_NAME'\"" | grep -q 1; then
  su postgres -c "createdb -O $DB_USER $DB_NAME"
  PGPASSWORD=$DB_PASSWORD psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U $DB_USER -d "$DB_NAME" -f db/schema.sql
fi

# MariaDB, when installed (.ci/run installs it): the "My Sql" target of the parallel database copy,
# reached through ODBC; the same user, password and database name as above.
if [ -x /etc/init.d/mariadb ]; then
  mariadb-admin ping >/dev/null 2>&1 || /etc/init.d/mariadb start >/dev/null
  mariadb -e "create user if not exists '$DB_USER'@'127.0.0.1' identified by '$DB_PASSWORD';
    create database if not exists \`$DB_NAME\`; grant all on \`$DB_NAME\`.* to '$DB_USER'@'127.0.0.1'"
fi

# The site
[ -f "$SITE/bin/App.dll" ] || dotnet build -nologo -v q App/App.vbproj
# Settings.txt in the format DatabaseConnection.SavePostgreSQLDBSettings writes: provider, server,
# user, port, database, and the password encrypted as Encryption64.Encrypt does (DES-CBC, base64).
if [ ! -f "$SITE/Settings.txt" ]; then
  ENC=$(printf %s "$DB_PASSWORD" | openssl enc -des-cbc -K 454E435259505449 -iv 1234567890ABCDEF -base64 -provider legacy -provider default)
  printf 'PostgreSQL\n127.0.0.1\n%s\n5432\n%s\n%s\n' "$DB_USER" "$DB_NAME" "$ENC" > "$SITE/Settings.txt"
fi

if ! [ -f "$OUT/fastcgi.pid" ] || ! kill -0 "$(cat "$OUT/fastcgi.pid")" 2>/dev/null; then
  MONO_IOMAP=all nohup fastcgi-mono-server4 --applications=/:"$SITE" --socket=tcp:127.0.0.1:$FASTCGI_PORT \
    > "$OUT/logs/fastcgi.log" 2>&1 &
  echo $! > "$OUT/fastcgi.pid"
fi
sed "s#@SITE@#$SITE#g; s#@OUT@#$OUT#g; s#@SITE_PORT@#$SITE_PORT#g; s#@FASTCGI_PORT@#$FASTCGI_PORT#g" nginx.conf > "$OUT/nginx/nginx.conf"
if [ -f "$OUT/nginx/nginx.pid" ] && kill -0 "$(cat "$OUT/nginx/nginx.pid")" 2>/dev/null; then
  nginx -p "$OUT/nginx" -c "$OUT/nginx/nginx.conf" -s reload
else
  nginx -p "$OUT/nginx" -c "$OUT/nginx/nginx.conf"
fi
for i in $(seq 1 120); do
  code=$(curl -s -o /dev/null -w '%{http_code}' http://127.0.0.1:$SITE_PORT/Default.aspx || true)
  case "$code" in 200|302) echo "site: http://127.0.0.1:$SITE_PORT/"; exit 0;; esac
  sleep 1
done
echo "the site did not answer; see $OUT/logs" >&2
exit 1
