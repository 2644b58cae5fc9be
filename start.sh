#!/usr/bin/env bash
# Starts the program: MariaDB with the schema, the web application built into src/bin/,
# fastcgi-mono-server4 serving src/ behind nginx on http://127.0.0.1:8080/
set -e
cd "$(dirname "$0")"
packages="curl mono-runtime mono-fastcgi-server4 nginx-light mariadb-server"
if ! dpkg -s $packages > /dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $packages
fi

mysqladmin ping > /dev/null 2>&1 || service mariadb start
mysql -e "CREATE DATABASE IF NOT EXISTS posinventory CHARACTER SET utf8mb4;
    CREATE USER IF NOT EXISTS 'posinventory'@'127.0.0.1' IDENTIFIED BY 'posinventory';
    GRANT ALL ON posinventory.* TO 'posinventory'@'127.0.0.1';"
mysql posinventory < src/App_Data/schema.sql

dotnet build src/App.vbproj

mkdir -p obj
[ -f obj/nginx.pid ] && nginx -p "$PWD/obj" -c "$PWD/nginx.conf" -s stop 2> /dev/null || true
pkill -f fastcgi-mono-server4 || true
sleep 1
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 > obj/fastcgi.log 2>&1 &
nginx -p "$PWD/obj" -c "$PWD/nginx.conf"
page=http://127.0.0.1:8080/Inventory/Report/CRReportPrepareDocument.aspx
until curl -sf -o /dev/null $page; do sleep 1; done
echo "Serving $page"
