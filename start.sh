#!/bin/sh
# Builds, creates the database when absent, and serves $SITE (src) on 127.0.0.1:$PORT (8080). Stop: pkill -f "$SITE"
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080}
SITE=$(realpath "${SITE:-src}")
RUN=$SITE/App_Data
dotnet build src/App.vbproj -nologo -v q
mkdir -p "$RUN"
[ -f "$RUN/passwords.db" ] || sqlite3 "$RUN/passwords.db" < schema.sql
sed "s|@PORT@|$PORT|; s|@FASTCGI@|$((PORT + 1))|; s|@SITE@|$SITE|; s|@RUN@|$RUN|g" nginx.conf > "$RUN/nginx.conf"
PATH=$PWD/stubs:$PATH nohup fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:$((PORT + 1)) > "$RUN/mono.log" 2>&1 &
nginx -c "$RUN/nginx.conf"
echo "http://127.0.0.1:$PORT/requestpasswordssearch.aspx"
