#!/bin/bash
# Builds the site, creates its database from the schema when there is none yet, and serves src/
# on http://127.0.0.1:8080 (fastcgi-mono-server4 behind nginx) until stopped.
set -e
cd "$(dirname "$0")"
dotnet build src/App.vbproj
[ -f src/App_Data/handshake.db ] || sqlite3 src/App_Data/handshake.db < src/App_Data/schema.sql
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 &
trap 'kill $!' EXIT
prefix=$(mktemp -d)
nginx -p "$prefix/" -c "$PWD/nginx.conf" -e stderr -g 'daemon off;'
