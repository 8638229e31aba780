#!/bin/bash
# Starts the SQL Server and payment API stand-ins, Mono's FastCGI server and nginx, all on
# 127.0.0.1, and prints the site's address. tools/stop.sh stops them.
set -euo pipefail
cd "$(dirname "$0")/.."
ROOT="$PWD"
SITE_PORT=${SITE_PORT:-8080} FASTCGI_PORT=9000 SQL_PORT=14330 PAY_PORT=8091
bash tools/stop.sh 2>/dev/null || true
[ -f src/bin/App.dll ] && [ -f run/bin/LinkSender.exe ] || bash tools/build.sh
mkdir -p run/tmp
export PATH="$ROOT/tools:$PATH" MONO_IOMAP=all
nohup mono run/bin/SqlServerStandIn.exe $SQL_PORT src/App_Data run/data > run/sqlserver.log 2>&1 &
echo $! > run/sqlserver.pid
nohup mono run/bin/PaymentApiStandIn.exe $PAY_PORT > run/paymentapi.log 2>&1 &
echo $! > run/paymentapi.pid
(cd src; nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:$FASTCGI_PORT > ../run/fastcgi.log 2>&1 & echo $! > ../run/fastcgi.pid)
sed -e "s|ROOT|$ROOT/src|; s|RUN|$ROOT/run|g; s|SITE_PORT|$SITE_PORT|; s|FASTCGI_PORT|$FASTCGI_PORT|" tools/nginx.conf > run/nginx.conf
nginx -p "$ROOT/run" -c "$ROOT/run/nginx.conf"
for i in $(seq 1 120); do
  if curl -s -o /dev/null "http://127.0.0.1:$SITE_PORT/Result.aspx"; then break; fi
  sleep 1
done
echo "Site running at http://127.0.0.1:$SITE_PORT/"
