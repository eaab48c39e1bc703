#!/usr/bin/env bash
# Builds if needed, then starts PostgreSQL, fastcgi-mono-server4 and nginx on 127.0.0.1 and serves the
# site until Ctrl-C. SITE, WORK, HTTP_PORT, FASTCGI_PORT and PG_PORT choose other folders and ports
# (the site's web.config names PG_PORT in its connection string).
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
SITE=$(realpath "${SITE:-$root/src}")
WORK=${WORK:-$root/work}
HTTP_PORT=${HTTP_PORT:-8080}
FASTCGI_PORT=${FASTCGI_PORT:-9000}
PG_PORT=${PG_PORT:-5433}
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)

[ -f "$SITE/bin/App.dll" ] || dotnet build "$root/src/App.vbproj"

as_postgres() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

mkdir -p "$WORK/nginx"
WORK=$(realpath "$WORK")
if [ ! -d "$WORK/pg" ]; then
  if [ "$(id -u)" = 0 ]; then install -d -o postgres "$WORK/pg"; else mkdir "$WORK/pg"; fi
  as_postgres "$pgbin/initdb" -D "$WORK/pg/data" -U postgres -A trust >/dev/null
  fresh=1
fi

pids=()
stop() {
  trap - INT TERM EXIT
  kill "${pids[@]}" 2>/dev/null || true
  as_postgres "$pgbin/pg_ctl" -D "$WORK/pg/data" -m fast stop >/dev/null 2>&1 || true
  wait
}
trap stop INT TERM EXIT

as_postgres "$pgbin/pg_ctl" -D "$WORK/pg/data" -l "$WORK/pg/log" -w \
  -o "-p $PG_PORT -k $WORK/pg -c listen_addresses=127.0.0.1" start >/dev/null
if [ -n "${fresh:-}" ]; then
  psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$PG_PORT" -U postgres -f "$root/db/schema.sql" >/dev/null
fi

PATH="$root/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:"$FASTCGI_PORT" \
  >"$WORK/mono.log" 2>&1 &
pids+=($!)

cat >"$WORK/nginx/nginx.conf" <<CONF
daemon off;
pid $WORK/nginx/nginx.pid;
error_log $WORK/nginx/error.log;
events {}
http {
  access_log off;
  charset utf-8;
  client_body_temp_path $WORK/nginx/body;
  fastcgi_temp_path $WORK/nginx/fastcgi;
  proxy_temp_path $WORK/nginx/proxy;
  uwsgi_temp_path $WORK/nginx/uwsgi;
  scgi_temp_path $WORK/nginx/scgi;
  server {
    listen 127.0.0.1:$HTTP_PORT;
    root $SITE;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_read_timeout 3600;
      fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
    }
  }
}
CONF
nginx -c "$WORK/nginx/nginx.conf" -p "$WORK/nginx" &
pids+=($!)

echo "Serving http://127.0.0.1:$HTTP_PORT/admin/encryptionkeys/keyrotation2.aspx (Ctrl-C stops)"
wait -n "${pids[@]}"
