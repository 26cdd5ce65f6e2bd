#!/usr/bin/env bash
# Builds DataFinder, serves a copy of the site with start.sh (the tests swap its query file and add
# their page SinOrden.aspx), runs the VB tests in tests/ against it, then stops it.
set -e
cd "$(dirname "$0")"
dotnet build -nologo -v q src/DataFinder.vbproj
SITE=$(mktemp -d)
cp -r src/. "$SITE"
cp tests/SinOrden.aspx "$SITE"
SITE="$SITE" ./start.sh >"$SITE.log" 2>&1 &
SERVER=$!
trap 'kill $SERVER 2>/dev/null; wait $SERVER; rm -rf "$SITE" "$SITE.log"' EXIT
curl -s -o /dev/null -m 180 --retry 60 --retry-connrefused --retry-delay 2 http://127.0.0.1:8089/Default.aspx || { cat "$SITE.log"; exit 1; }
DATAFINDER_SITE="$SITE" dotnet test -nologo tests/DataFinder.Tests.vbproj
