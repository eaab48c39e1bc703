#!/usr/bin/env bash
# Builds, then tests the page against a throwaway copy of the site, its own PostgreSQL cluster and
# web server on other ports (started by start.sh), and stops them all, also when a test fails.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
dotnet build "$root/src/App.vbproj"

tmp=$(mktemp -d)
chmod 755 "$tmp"
cp -r "$root/src" "$tmp/site"
export SITE="$tmp/site" WORK="$tmp/work" HTTP_PORT=8091 FASTCGI_PORT=9091 PG_PORT=5491
sed -i "s/Port=[0-9]*/Port=$PG_PORT/" "$SITE/web.config"

"$root/start.sh" &
server=$!
trap 'kill $server; wait $server || true; rm -rf "$tmp"' EXIT

for _ in $(seq 300); do
  curl -sf -o /dev/null "http://127.0.0.1:$HTTP_PORT/error/nonsecurityadmin.aspx" && break
  kill -0 $server 2>/dev/null || exit 1
  sleep 1
done

SITE_URL="http://127.0.0.1:$HTTP_PORT" SITE_DIR="$SITE" dotnet test "$root/tests/Tests.vbproj"
