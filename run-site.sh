#!/usr/bin/env bash
# Starts the site on 127.0.0.1:$PORT (default 8080): builds it if needed, makes the database from
# database/news.sql and the logs from xml/normal.xml when missing, then runs Debian's
# mono-fastcgi-server4 from the web root behind nginx until stopped (Ctrl-C), and stops both.
# WEBROOT picks another copy of the web root (the tests use one of their own).
set -euo pipefail
root="$(cd "$(dirname "$0")" && pwd)"
web="$(cd "${WEBROOT:-$root/003_melranornews/src}" && pwd)"
port="${PORT:-8080}"
[ -f "$web/bin/melranornews.dll" ] || dotnet build "$root/003_melranornews/src/melranornews.vbproj" -v q
[ -f "$web/database/news.db" ] || sqlite3 "$web/database/news.db" < "$web/database/news.sql"
for log in log event; do [ -f "$web/xml/$log.xml" ] || cp "$web/xml/normal.xml" "$web/xml/$log.xml"; done
mkdir -p "$web/uploadfile"
run="$(mktemp -d)"
cat > "$run/nginx.conf" <<CONF
daemon off;
user root;
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
  include /etc/nginx/mime.types;
  access_log off;
  client_body_temp_path $run/body;
  fastcgi_temp_path $run/fastcgi;
  proxy_temp_path $run/proxy;
  uwsgi_temp_path $run/uwsgi;
  scgi_temp_path $run/scgi;
  client_max_body_size 10m;
  server {
    listen 127.0.0.1:$port;
    root $web;
    index index.aspx;
    location / { try_files \$uri \$uri/ @mono; }
    location ~ \.(aspx|ashx|axd)$ { try_files /nonexistent @mono; }
    location @mono {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass unix:$run/fastcgi.sock;
    }
  }
}
CONF
cd "$web"
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$web" /socket=unix:"$run/fastcgi.sock" >"$run/fastcgi.log" 2>&1 &
fastcgi=$!
nginx -p "$run" -c "$run/nginx.conf" 2>/dev/null &
server=$!
trap 'kill $server $fastcgi 2>/dev/null; wait $server $fastcgi 2>/dev/null; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
echo "site: http://127.0.0.1:$port/ (web root $web; Ctrl-C stops it)"
wait
