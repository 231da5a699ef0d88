#!/usr/bin/env bash
# Builds the site and serves it at http://127.0.0.1:${PORT:-8080}/NetFlashGraphs/ until stopped.
set -eu
cd "$(dirname "$0")"
export PORT=${PORT:-8080} FCGI_PORT=${FCGI_PORT:-$((${PORT:-8080} + 1))}
export SITE=$PWD/002_NetFlashGraphs/src RUN=$(mktemp -d)
dotnet build "$SITE/NetFlashGraphs.vbproj" -nologo -v q
envsubst '${PORT} ${FCGI_PORT} ${SITE} ${RUN}' < nginx.conf > "$RUN/nginx.conf"
# The FastCGI server stops when its input ends: this script holds the pipe open while it runs.
# One connection at a time: GDI+ under Mono crashed the server when a page's images were drawn at once.
mkfifo "$RUN/stdin"
fastcgi-mono-server4 --applications=/NetFlashGraphs:"$SITE" --socket=tcp:127.0.0.1:$FCGI_PORT --maxconns=1 < "$RUN/stdin" &
fcgi=$!
exec 3> "$RUN/stdin"
nginx -c "$RUN/nginx.conf" -g 'daemon off;' &
web=$!
trap 'kill $fcgi $web 2>/dev/null; wait; rm -rf "$RUN"' EXIT
trap 'exit 0' INT TERM
echo "Serving http://127.0.0.1:$PORT/NetFlashGraphs/"
wait -n
