#!/bin/bash
# Builds src/ and starts, in the background, MariaDB (its data in run/db, schema loaded) and the site
# under fastcgi-mono-server4 behind nginx on http://127.0.0.1:8080/. Stop: kill $(cat run/*.pid)
set -e
cd "$(dirname "$0")"
top=$PWD
run=$top/run
mkdir -p "$run"
dotnet build src/App.vbproj -nologo -v q

[ -d "$run/db" ] || mariadb-install-db --user=root --datadir="$run/db" >"$run/db-install.log" 2>&1
mariadbd --user=root --datadir="$run/db" --socket="$run/db.sock" --port=3306 --bind-address=127.0.0.1 \
  --pid-file="$run/mariadb.pid" >"$run/mariadb.log" 2>&1 &
for i in $(seq 60); do mariadb --socket="$run/db.sock" -uroot -e '' 2>/dev/null && break; sleep 1; done
mariadb --socket="$run/db.sock" -uroot <<SQL
CREATE DATABASE IF NOT EXISTS pos CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos';
GRANT ALL ON pos.* TO 'pos'@'127.0.0.1';
SQL
mariadb --socket="$run/db.sock" -uroot pos <src/schema.sql

fastcgi-mono-server4 /applications=/:"$top/src" /socket=tcp:127.0.0.1:9000 >"$run/mono.log" 2>&1 &
echo $! >"$run/mono.pid"
cat >"$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:8080;
    root $top/src;
    location / {
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
nginx -c "$run/nginx.conf"
for i in $(seq 120); do curl -sf -o /dev/null http://127.0.0.1:8080/stubs/Login.aspx && break; sleep 1; done
echo "Site at http://127.0.0.1:8080/stubs/Login.aspx"
