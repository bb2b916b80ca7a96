#!/bin/sh
# Builds the site and serves it on http://127.0.0.1:8080 through nginx and Mono's FastCGI server.
set -e
cd "$(dirname "$0")"
dotnet build src/App.vbproj
[ -f src/App_Data/App.db ] || sqlite3 src/App_Data/App.db < src/App_Data/App.sql
fastcgi-mono-server4 /applications=/:src /socket=tcp:127.0.0.1:9000 &
trap "kill $!" EXIT
nginx -p "$PWD" -c nginx.conf
