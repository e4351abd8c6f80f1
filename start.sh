#!/usr/bin/env bash
# Starts the Visit Closing page on this machine: installs what is missing, builds, starts
# PostgreSQL (loading src/schema.sql into a new database), fastcgi-mono-server4 and nginx on
# 127.0.0.1, and prints the address.
#   bash start.sh         start
#   bash start.sh test    start, then run the tests against it
# Settings: PORT (nginx, default 8080), FCGI_PORT (default 9000).
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
PORT=${PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
RUN=$ROOT/.run
mkdir -p "$RUN"

need=()
for p in mono-devel mono-fastcgi-server4 nginx-light postgresql; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${need[@]}"
fi
[ -f node_modules/jquery-ui-dist/jquery-ui.min.js ] || npm install --no-audit --no-fund
dotnet build src/App.vbproj -nologo -v q

# PostgreSQL, with the database and user that src/web.config names
read -r pgver pgcluster < <(pg_lsclusters -h | head -n 1 | awk '{print $1, $2}')
pg_ctlcluster "$pgver" "$pgcluster" start 2>/dev/null || true
psql_admin() { su postgres -c "psql -qtA -v ON_ERROR_STOP=1 $*"; }
if [ -z "$(psql_admin "-c \"SELECT 1 FROM pg_database WHERE datname = 'visitclosing'\"")" ]; then
  psql_admin "-c \"CREATE USER visitclosing PASSWORD 'visitclosing'\"" 2>/dev/null || true
  psql_admin "-c \"CREATE DATABASE visitclosing OWNER visitclosing\""
  PGPASSWORD=visitclosing psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U visitclosing visitclosing -f src/schema.sql
fi

# fastcgi-mono-server4 behind nginx; a second start replaces the first
for f in "$RUN"/fastcgi.pid "$RUN"/nginx.pid; do
  [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null || true
done
sleep 1
nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:"$FCGI_PORT" \
  >"$RUN/fastcgi.log" 2>&1 &
echo $! >"$RUN/fastcgi.pid"
cat >"$RUN/nginx.conf" <<EOF
user root;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
  include /etc/nginx/mime.types;
  access_log off;
  client_body_temp_path $RUN;
  fastcgi_temp_path $RUN;
  server {
    listen 127.0.0.1:$PORT;
    root $ROOT/src;
    location = / { return 302 /Login.aspx; }
    location /Img/ { }
    location /lib/ { alias $ROOT/node_modules/; }
    location ~ \.(aspx|axd)(/|\$) {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
    location / { return 404; }
  }
}
EOF
nginx -c "$RUN/nginx.conf" -p "$RUN"

URL=http://127.0.0.1:$PORT
for _ in $(seq 60); do
  curl -sf -o /dev/null "$URL/Login.aspx" && break
  sleep 1
done
curl -sf -o /dev/null "$URL/Login.aspx" || { echo "The page did not start; see $RUN/fastcgi.log" >&2; exit 1; }
echo "Visit Closing runs at $URL/Login.aspx"

if [ "${1:-}" = test ]; then
  BASE_URL=$URL dotnet test tests/Tests.vbproj -nologo
fi
