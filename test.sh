#!/usr/bin/env bash
# Builds and stages a fresh copy of the site with the sample school, serves it on 127.0.0.1
# (serve.sh), runs the tests in tests/ against it, then stops what it started.
set -euo pipefail
cd "$(dirname "$0")"
export SITE=${SITE:-$PWD/build/test-site} PORT=${PORT:-8181} FCGI_PORT=${FCGI_PORT:-9181}
mkdir -p build
./serve.sh > build/serve.log 2>&1 &
server=$!
trap 'kill $server 2>/dev/null; wait $server' EXIT
for _ in $(seq 120); do
    curl -s -o /dev/null -m 5 "http://127.0.0.1:$PORT/Default3.aspx" && break
    kill -0 $server 2>/dev/null || { cat build/serve.log; exit 1; }
    sleep 2
done
SITE_URL="http://127.0.0.1:$PORT/" SITE_DIR="$SITE" dotnet test tests/SiteTests.vbproj
