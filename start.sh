#!/bin/sh
# Builds the site, lays its database if missing, and serves src/ with fastcgi-mono-server4
# behind nginx (standing in for IIS), both on 127.0.0.1. "./start.sh stop" stops both.
cd "$(dirname "$0")" && mkdir -p .run && run=$PWD/.run port=${PORT:-8080}
if [ "$1" = stop ]; then
  nginx -p "$run" -c nginx.conf -s stop; kill $(cat "$run/mono.pid"); exit 0
fi
set -e
dotnet build src/wd03m.vbproj
[ -f src/App_Data/blog.db ] || sqlite3 src/App_Data/blog.db < src/App_Data/blog.sql
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
  server {
    listen 127.0.0.1:$port;
    access_log off;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME $PWD/src\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9090;
    }
  }
}
CONF
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9090 >"$run/mono.log" 2>&1 &
echo $! >"$run/mono.pid"
nginx -p "$run" -c nginx.conf
url=http://127.0.0.1:$port/mobileAdd.aspx
for i in $(seq 120); do curl -sfo /dev/null "$url" && break || sleep 1; done
echo "$url"
