#!/bin/bash
# The web host: starts the database side (database/start.sh), then serves every web part at
# http://127.0.0.1:8080/<part>/ (its folder's name) through nginx and
# fastcgi-mono-server4. Runs until stopped: Ctrl-C, or kill "$(cat /tmp/fab-web.pid)".
set -e
cd "$(dirname "$0")/.."
[ "$1" = --no-build ] || dotnet build Backend.slnx -nologo -v q
database/start.sh

if [ -f /tmp/fab-web.pid ]; then kill "$(cat /tmp/fab-web.pid)" 2>/dev/null || true; fi
nginx -c "$PWD/web/nginx.conf" -s quit 2>/dev/null || true
sleep 1
apps=""
for site in */src; do
    [ -f $site/Global.asax ] || continue
    part=$(basename "$(dirname $site)")
    apps="$apps,/$part:$PWD/$site"
done
nginx -c "$PWD/web/nginx.conf"
MONO_IOMAP=all fastcgi-mono-server4 /applications=${apps#,} /socket=tcp:127.0.0.1:9000 &
echo $! >/tmp/fab-web.pid
trap 'kill "$(cat /tmp/fab-web.pid)" 2>/dev/null; nginx -c "$PWD/web/nginx.conf" -s quit' EXIT INT TERM
wait
