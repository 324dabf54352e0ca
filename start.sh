#!/bin/bash
# Starts the site at http://127.0.0.1:8080/, installing what is missing; "./start.sh test" runs the tests on it, then stops it.
set -e
cd "$(dirname "$0")"
dpkg -s curl postgresql mono-fastcgi-server4 nginx-light &>/dev/null || { apt-get update; apt-get install -y curl postgresql mono-fastcgi-server4 nginx-light; }
pg_ctlcluster 15 main start || true
export PGPASSWORD=cas
if ! runuser -u postgres -- psql -lqt | grep -qw cas; then
  runuser -u postgres -- psql -c "CREATE ROLE cas LOGIN PASSWORD 'cas'" -c "CREATE DATABASE cas OWNER cas"
  psql -h localhost -U cas -qf src/App_Data/schema.sql
fi
dotnet build src/App.vbproj
cat > /tmp/cas-nginx.conf <<CONF
pid /tmp/cas-nginx.pid;
events {}
http { server {
  listen 127.0.0.1:8080;
  location / {
    include /etc/nginx/fastcgi_params;
    fastcgi_param SCRIPT_FILENAME $PWD/src\$fastcgi_script_name;
    fastcgi_param PATH_INFO "";
    fastcgi_pass 127.0.0.1:9000;
  }
} }
CONF
nginx -c /tmp/cas-nginx.conf 2>>/tmp/cas-nginx.log
fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:9000 &>/tmp/cas-mono.log &
until curl -sfo /dev/null 127.0.0.1:8080/SignIn.axd; do sleep 1; done
if [ "$1" = test ]; then
  trap 'kill $!; nginx -c /tmp/cas-nginx.conf -s stop' EXIT
  psql -h localhost -U cas -qf tests/data.sql
  dotnet test tests
else
  echo "Open http://127.0.0.1:8080/SignIn.axd?DoCode=D1&HoCode=H1"
fi
