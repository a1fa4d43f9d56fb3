#!/usr/bin/env bash
# Builds the site and the stand-ins, starts the stand-ins (stubs/) and serves src/ at http://127.0.0.1:8080/
# (nginx in front of fastcgi-mono-server4), in the foreground.
set -e
cd "$(dirname "$0")"
dotnet build src/WebPhoto.vbproj -nologo -v q
dotnet build stubs/Stubs.vbproj -nologo -v q
mkdir -p run src/wxImg src/wx_img/mens
trap 'kill $(jobs -p) 2>/dev/null' EXIT
mono stubs/bin/Stubs.exe src/App_Data run/db &
MONO_IOMAP=all fastcgi-mono-server4 --applications=/:"$PWD/src" --socket=tcp:127.0.0.1:9000 --printlog &
nginx -p "$PWD" -c host/nginx.conf -g 'daemon off;' &
wait -n
