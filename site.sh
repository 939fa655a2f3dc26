#!/usr/bin/env bash
# The site on http://127.0.0.1:8080/: Debian's nginx in front of mono-fastcgi-server4, with the
# SQL Server stand-in from stubs/ on 127.0.0.1:1433.
#   ./site.sh start [data.sql ...]   install, build and serve until Ctrl-C; data files are loaded after the schema
#   ./site.sh test                   install, build, serve, and run the tests
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD
run=$(mktemp -d)

dpkg -s mono-complete mono-fastcgi-server4 nginx >/dev/null 2>&1 || {
    apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete mono-fastcgi-server4 nginx
}
dotnet build src/App.vbproj && dotnet build mvc && dotnet build stubs

mode=${1:-start}
shift || true
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$run"' EXIT
dotnet stubs/bin/Debug/net10.0/TdsServer.dll src/App_Data/mvldb.sql "$@" > "$run/db.log" 2>&1 &
fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 > "$run/fastcgi.log" 2>&1 &
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run; fastcgi_temp_path $run; proxy_temp_path $run; uwsgi_temp_path $run; scgi_temp_path $run;
    server {
        listen 127.0.0.1:8080;
        root $root/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
nginx -c "$run/nginx.conf" -p "$run" &
for i in $(seq 120); do curl -sf -o /dev/null http://127.0.0.1:8080/ && break; sleep 1; done
echo "Serving http://127.0.0.1:8080/"
if [ "$mode" = test ]; then
    dotnet test tests
else
    wait
fi
