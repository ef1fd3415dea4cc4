#!/usr/bin/env bash
# Builds both parts, stages one site folder (SITE, default build/site) with the sample school from
# stubs/, and serves it on 127.0.0.1:PORT (default 8080): fastcgi-mono-server4 on FCGI_PORT behind
# nginx. Ctrl-C (or TERM) ends both. Needs the dotnet SDK and Debian's mono-complete,
# mono-fastcgi-server4, nginx-light and sqlite3.
set -euo pipefail
cd "$(dirname "$0")"
SITE=${SITE:-$PWD/build/site}
PORT=${PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
SITE=$(realpath -m "$SITE")

rm -rf "$SITE" && mkdir -p "$SITE/report" "$SITE.nginx"
dotnet build -nologo -v q -clp:ErrorsOnly -c Release 001_part/src/App.vbproj -o "$SITE/bin"
dotnet build -nologo -v q -clp:ErrorsOnly -c Release 002_part/src/App.vbproj -o "$SITE/bin"
cp 001_part/src/*.aspx 002_part/src/*.aspx 002_part/src/*.master "$SITE/"
cp 001_part/src/web.config 001_part/src/Config.txt 001_part/src/nCounter.txt stubs/sample/SchoolLicense.txt "$SITE/"
# The pages name the data file transcriptsweb + two digits of licence line 8 + .accdb.
year=$(sed -n 8p stubs/sample/SchoolLicense.txt)
cat 001_part/src/schema/transcriptsweb.sql stubs/sample/transcriptsweb.sql | sqlite3 "$SITE/transcriptsweb${year:2:2}.accdb"
cat 001_part/src/schema/semesterweb.sql stubs/sample/semesterweb.sql | sqlite3 "$SITE/semesterweb.accdb"

cat > "$SITE.nginx/nginx.conf" <<EOF
pid $SITE.nginx/nginx.pid;
error_log $SITE.nginx/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $SITE.nginx;
    server {
        listen 127.0.0.1:$PORT;
        root $SITE;
        index Default.aspx;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
        }
    }
}
EOF

pids=()
trap 'kill "${pids[@]}" 2>/dev/null; wait' EXIT
trap 'exit 0' INT TERM
fastcgi-mono-server4 /applications=/:"$SITE"/ /socket=tcp:127.0.0.1:"$FCGI_PORT" &
pids+=($!)
nginx -p "$SITE.nginx" -c "$SITE.nginx/nginx.conf" -g 'daemon off;' &
pids+=($!)
echo "Serving http://127.0.0.1:$PORT/Default.aspx"
wait
