#!/usr/bin/env bash
# Starts the prefinish stock report: builds it, starts MariaDB with its own data folder where none answers,
# creates the database and loads its schema, then serves src/ with fastcgi-mono-server4 behind nginx on 127.0.0.1:8080.
set -e
cd "$(dirname "$0")"
root=$PWD run=$PWD/.run
mkdir -p "$run"
dotnet build src/App.vbproj -nologo -v q

if ! mariadb-admin -h127.0.0.1 -P3306 ping >/dev/null 2>&1; then
    [ -d "$run/db/mysql" ] || mariadb-install-db --user=root --datadir="$run/db" >"$run/db-install.log"
    nohup mariadbd --user=root --datadir="$run/db" --socket="$run/db.sock" --bind-address=127.0.0.1 --port=3306 >"$run/db.log" 2>&1 &
    for i in $(seq 60); do mariadb-admin --socket="$run/db.sock" ping >/dev/null 2>&1 && break; sleep 1; done
fi
sock=$run/db.sock; [ -S "$sock" ] || sock=/run/mysqld/mysqld.sock
mariadb --socket="$sock" <<'SQL'
CREATE DATABASE IF NOT EXISTS pos CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'pos'@'localhost' IDENTIFIED BY 'pos';
CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos';
GRANT ALL ON pos.* TO 'pos'@'localhost', 'pos'@'127.0.0.1';
SQL
mariadb --socket="$sock" pos <src/App_Data/schema.sql

for name in fastcgi nginx; do [ -f "$run/$name.pid" ] && kill "$(cat "$run/$name.pid")" 2>/dev/null || true; done
sleep 1
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 >"$run/fastcgi.log" 2>&1 &
echo $! >"$run/fastcgi.pid"
cat >"$run/nginx.conf" <<CONF
user $(id -un);
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run/body;
    fastcgi_temp_path $run/fastcgi;
    proxy_temp_path $run/proxy;
    server {
        listen 127.0.0.1:8080;
        root $root/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
nginx -c "$run/nginx.conf"

url="http://127.0.0.1:8080/prefinishstockreport.aspx?InvenID=1&LangID=2&StaffID=2&StaffRoleID=2"
for i in $(seq 120); do curl -sf -o /dev/null "$url" && break; sleep 1; done
echo "Serving $url"
