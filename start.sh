#!/usr/bin/env bash
# Starts the site on http://127.0.0.1:8080: makes the database from the schema and the start data,
# then runs Mono's FastCGI server behind nginx, both on 127.0.0.1, until stopped.
# Usage: bash start.sh [web root] [http port] [fastcgi port] [data .sql]
set -e
here=$(cd "$(dirname "$0")" && pwd)
root=$(cd "${1:-$here/src}" && pwd)
http=${2:-8080}
fcgi=${3:-9000}
data=${4:-$here/stubs/WindowsServer/startdata.sql}

rm -f "$root/App_Data/App.db" "$root/App_Data/App.db-wal" "$root/App_Data/App.db-shm"
cat "$here"/src/App_Data/*.sql "$data" | sqlite3 "$root/App_Data/App.db"

run=$(mktemp -d)
cat > "$run/nginx.conf" <<EOF
daemon off;
master_process off;
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run/body;
    fastcgi_temp_path $run/fastcgi;
    proxy_temp_path $run/proxy;
    uwsgi_temp_path $run/uwsgi;
    scgi_temp_path $run/scgi;
    server {
        listen 127.0.0.1:$http;
        root $root;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$fcgi;
        }
    }
}
EOF

fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:"$fcgi" &
server=$!
nginx -c "$run/nginx.conf" -p "$run" &
proxy=$!
trap 'kill $server $proxy 2>/dev/null; rm -rf "$run"' EXIT
trap 'exit 0' TERM INT
wait
