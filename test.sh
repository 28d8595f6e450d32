#!/bin/bash
# Builds both parts, serves a fresh copy of the site on loopback, runs every test of both parts
# with xunit under mono, and stops all that it started. TEST_PORT moves the ports it uses.
set -e
root=$(cd "$(dirname "$0")" && pwd); cd "$root"
export MONO_IOMAP=all
port=${TEST_PORT:-18080}
dotnet build -nologo -v q 001_SytaZoNet/tests/SytaZo.Net.Tests.csproj
dotnet build -nologo -v q 002_WebFtp/tests/WebFtp.Tests.vbproj
run=$root/.run/test; rm -rf "$run"; mkdir -p "$run"
site=$run/site; tests=002_WebFtp/tests/bin/Debug/net48
cp -r 002_WebFtp/src "$site"; rm -rf "$site/obj" "$site/App_Data"; mkdir -p "$site/App_Data/Logs"
sed -i "s|http://127.0.0.1:[0-9]*/|http://127.0.0.1:$((port + 2000))/|" "$site/web.config"
cp 002_WebFtp/tests/site/*.aspx "$site"; cp $tests/WebFtp.Tests.dll "$site/bin"
pids=()
trap 'kill "${pids[@]}" 2>/dev/null; wait 2>/dev/null' EXIT
./serve.sh "$site" $port "$run/serve" & pids+=($!)
mkdir "$run/ftp"; /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p $((port + 2100)) -d "$run/ftp" -u webftp -P webftp > "$run/ftp.log" 2>&1 & pids+=($!)
for i in $(seq 60); do curl -s -o /dev/null "http://127.0.0.1:$port/" && break; sleep 1; done
export WEBFTP_URL=http://127.0.0.1:$port/ WEBFTP_SITE=$site
export WEBFTP_FTP=$run/ftp WEBFTP_FTP_PORT=$((port + 2100))
xunit=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
status=0
mono "$xunit" 001_SytaZoNet/tests/bin/Debug/net48/SytaZo.Net.Tests.dll $tests/WebFtp.Tests.dll \
    -noappdomain -parallel none -xml "$run/results.xml" || status=$?
python3 - "$run/results.xml" <<'PY'
import sys, xml.etree.ElementTree as t
a = t.parse(sys.argv[1]).getroot().findall("assembly")
n = lambda k: sum(int(x.get(k)) for x in a)
print(f"{n('passed')} passed, {n('failed') + n('errors')} failed, {n('skipped')} skipped")
PY
exit $status
