#!/usr/bin/env bash
# Builds the site and starts PostgreSQL (with its role, database and schema), the FastCGI Mono
# server and nginx on 127.0.0.1:8080; then prints the example page's address.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
dotnet build "$root/src/UIOTPayWeb.vbproj" -nologo -v q

service postgresql start >/dev/null
pg() { (cd / && su postgres -c "psql -tAc \"$1\""); }
for i in $(seq 30); do pg "SELECT 1" >/dev/null 2>&1 && break; sleep 1; done
[ "$(pg "SELECT 1 FROM pg_roles WHERE rolname = 'uiotpay'")" = 1 ] || pg "CREATE ROLE uiotpay LOGIN PASSWORD 'uiotpay'"
[ "$(pg "SELECT 1 FROM pg_database WHERE datname = 'uiotpay'")" = 1 ] || pg "CREATE DATABASE uiotpay OWNER uiotpay"
PGPASSWORD=uiotpay PGOPTIONS="-c client_min_messages=warning" psql -h 127.0.0.1 -U uiotpay -d uiotpay -q -v ON_ERROR_STOP=1 -f "$root/src/App_Data/schema.sql"

mkdir -p "$root/.run/tmp"
pkill -f "fastcgi-mono-server4.*127.0.0.1:9081" || true
pkill -f "nginx -p .*/\.run/ -c" && sleep 1 || true
PATH="$root/stubs:$PATH" MONO_IOMAP=all nohup fastcgi-mono-server4 --applications=/:"$root/src" \
    --socket=tcp:127.0.0.1:9081 > "$root/.run/fastcgi.log" 2>&1 &
nginx -p "$root/.run/" -c "$root/nginx.conf"
for i in $(seq 60); do curl -s -o /dev/null http://127.0.0.1:8080/Default.aspx && break; sleep 1; done
echo "UIOTPayWeb: http://127.0.0.1:8080/Default.aspx"
