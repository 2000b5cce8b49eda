#!/bin/bash
# Starts the site (./start.sh), runs the tests against it, then stops the servers again.
cd "$(dirname "$0")"
./start.sh || exit 1
dotnet test tests/Tests.vbproj
status=$?
kill "$(cat run/nginx.pid)" "$(cat run/fastcgi.pid)"
exit $status
