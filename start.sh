#!/usr/bin/env bash
# Builds DataFinder and serves its example page on 127.0.0.1: nginx -> mono-fastcgi-server4 -> the
# site (src/, or $SITE), with the SQL Server stand-in (stubs/SqlServer) behind it. Ctrl-C stops all.
set -e
cd "$(dirname "$0")"
SITE=${SITE:-$PWD/src}
RUN=$(mktemp -d)
export MONO_IOMAP=all
dotnet build -nologo -v q src/DataFinder.vbproj
dotnet build -nologo -v q stubs/SqlServer/SqlServer.vbproj
trap 'kill $PIDS 2>/dev/null; wait; rm -rf "$RUN"' EXIT
trap 'exit 0' INT TERM
dotnet stubs/SqlServer/bin/SqlServer.dll 14330 src/App_Data/Ventas.sql &
PIDS=$!
fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:9089 >"$RUN/fastcgi.log" 2>&1 &
PIDS="$PIDS $!"
sed "s|@RUN@|$RUN|g; s|@SITE@|$SITE|g" nginx.conf >"$RUN/nginx.conf"
nginx -e "$RUN/error.log" -c "$RUN/nginx.conf" &
PIDS="$PIDS $!"
echo "DataFinder: http://127.0.0.1:8089/Default.aspx"
wait
