#!/bin/bash
# Builds the site and serves it on http://127.0.0.1:${PORT:-8080}/ in the foreground until stopped.
set -e
cd "$(dirname "$0")"
dotnet build -nologo -v q 002_WebFtp/src/WebFtp.vbproj
exec ./serve.sh 002_WebFtp/src ${PORT:-8080} .run/site
