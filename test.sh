#!/usr/bin/env bash
# Builds everything, starts the site with start.sh, runs the xunit tests with mono, then stops what it started.
cd "$(dirname "$0")"
dotnet build tests/WebPhoto.Tests.vbproj -nologo -v q || exit 1
rm -rf run/db; mkdir -p run
setsid ./start.sh > run/start.log 2>&1 &
site=$!
for i in $(seq 120); do curl -sf -o /dev/null 'http://127.0.0.1:8080/photoWeb.ashx?action=getImg' && break; sleep 1; done
runner=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
mono "$runner" tests/bin/WebPhoto.Tests.dll -xml run/tests.xml
rc=$?
kill -- -$site
summary=$(grep -o '<assembly [^>]*' run/tests.xml 2>/dev/null)
passed=$(echo "$summary" | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*')
failed=$(echo "$summary" | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*')
echo "${passed:-0} passed, ${failed:-0} failed"
[ "$rc" = 0 ] && [ -n "$passed" ]
