#!/bin/bash
# Builds App.dll into src/bin and the stand-ins into run/bin; fetches jQuery from npm.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build src/App.vbproj -nologo -v q
for project in stubs/SqlServer/SqlServer.vbproj stubs/PaymentApi/PaymentApi.vbproj stubs/LinkSender/LinkSender.vbproj; do
  dotnet build "$project" -nologo -v q -o run/bin
done
if [ ! -f src/Javascript/jquery-3.5.1.min.js ]; then
  mkdir -p run && npm install --prefix run --no-save --silent jquery@3.5.1 >/dev/null
  cp run/node_modules/jquery/dist/jquery.min.js src/Javascript/jquery-3.5.1.min.js
fi
