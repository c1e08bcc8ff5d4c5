#!/bin/bash
# Starts the program: MariaDB (the schema and seed loaded when the database is missing), the site laid out in site/,
# fastcgi-mono-server4 behind nginx on 127.0.0.1:8080
set -e
cd "$(dirname "$0")"
ROOT=$PWD

mysqladmin ping --silent 2>/dev/null || service mariadb start
mysql -e "USE inventory" 2>/dev/null || mysql < src/Database.sql
mysql -e "CREATE USER IF NOT EXISTS 'inventory'@'localhost' IDENTIFIED BY 'inventory'; GRANT ALL ON inventory.* TO 'inventory'@'localhost'"

dotnet build src/App.vbproj -v q -nologo
rm -rf site && mkdir -p site/bin
cp src/bin/*.dll site/bin/
cp -r src/Inventory src/UserControl src/Resources src/Images src/Web.config stubs/*.aspx site/

[ -f /tmp/inventory-mono.pid ] && kill "$(cat /tmp/inventory-mono.pid)" 2>/dev/null || true
[ -f /tmp/inventory-nginx.pid ] && kill "$(cat /tmp/inventory-nginx.pid)" 2>/dev/null || true
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$ROOT/site" /socket=tcp:127.0.0.1:9000 > /tmp/inventory-mono.log 2>&1 &
echo $! > /tmp/inventory-mono.pid
cat > /tmp/inventory-nginx.conf <<CONF
pid /tmp/inventory-nginx.pid;
error_log /tmp/inventory-nginx.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
        root $ROOT/site;
        location / {
            index default.aspx;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
nginx -c /tmp/inventory-nginx.conf

for i in $(seq 1 60); do
    curl -sf -o /dev/null http://127.0.0.1:8080/logout.aspx && break
    sleep 2
done
echo "Sign in at http://127.0.0.1:8080/logout.aspx as staff / staff123"
