#!/bin/sh
# Builds every part, starts the web host with the database side (web/start.sh) and runs the tests
# under Mono (OrderMaintenance's on Xvfb when there is no display).
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
if [ -z "$DISPLAY" ]; then
    export DISPLAY=:99
    Xvfb :99 -screen 0 1024x768x24 >/dev/null 2>&1 &
fi
dotnet build Backend.slnx
if [ -f /tmp/fab-web.pid ]; then kill "$(cat /tmp/fab-web.pid)" 2>/dev/null || true; fi
web/start.sh --no-build >/tmp/fab-web.log 2>&1 &
tries=0
until curl -sf -o /dev/null "http://127.0.0.1:8080/fabSupplier/ProcessMaterialOrder.asmx?wsdl"; do
    tries=$((tries + 1))
    if [ $tries -gt 300 ]; then cat /tmp/fab-web.log; exit 1; fi
    sleep 1
done
dotnet test Backend.slnx --no-build -m:1
