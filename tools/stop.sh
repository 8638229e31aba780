#!/bin/bash
# Stops what tools/start.sh started.
cd "$(dirname "$0")/.."
[ -f run/nginx.pid ] && kill "$(cat run/nginx.pid)" 2>/dev/null
for name in fastcgi paymentapi sqlserver; do
  [ -f run/$name.pid ] && kill "$(cat run/$name.pid)" 2>/dev/null
  rm -f run/$name.pid
done
sleep 1
