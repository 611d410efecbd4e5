#!/usr/bin/env bash
# Installs what the page needs, builds it, creates the database when it is missing, and serves the page on
# http://127.0.0.1:$PORT (default 8080) with fastcgi-mono-server4 behind nginx, until stopped (Ctrl+C).
set -euo pipefail
cd "$(dirname "$0")"
PORT=${PORT:-8080}
FASTCGI_PORT=${FASTCGI_PORT:-$((PORT + 1000))}

missing=()
for package in mono-complete mono-fastcgi-server4 nginx-light sqlite3; do
    dpkg -s "$package" >/dev/null 2>&1 || missing+=("$package")
done
command -v npm >/dev/null || missing+=(npm)
if ((${#missing[@]})); then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y "${missing[@]}"
fi
npm install --no-audit --no-fund --ignore-scripts
mkdir -p src/Scripts/js
cp node_modules/jquery/tmp/jquery.js src/Scripts/jquery-1.8.0.min.js
cp node_modules/jquery-ui-dist/jquery-ui.js node_modules/jquery-ui-dist/jquery-ui.css src/Scripts/js/
dotnet build src/App.vbproj
[ -f src/App_Data/dialysis.db ] || sqlite3 src/App_Data/dialysis.db < src/App_Data/schema.sql

run="$PWD/.run"
mkdir -p "$run"
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run/client_body;
    fastcgi_temp_path $run/fastcgi;
    server {
        listen 127.0.0.1:$PORT;
        root $PWD/src;
        location / {
            fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
PATH="$PWD/host:$PATH" fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:"$FASTCGI_PORT" &
fastcgi=$!
trap 'kill $fastcgi 2>/dev/null' EXIT
echo "Serving http://127.0.0.1:$PORT/Dialysis/DialysisMedicineRequest.aspx?Pt_No=IP000123&DoCode=D001"
nginx -c "$run/nginx.conf" -g 'daemon off;'
