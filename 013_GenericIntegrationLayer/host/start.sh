#!/usr/bin/env bash
# Starts the OData integration web service (013) at http://127.0.0.1:8080/odata/ : the licence server
# stand-in, the FastCGI Mono server with the site (../src) and nginx in front of it.
# Build first: dotnet build RnD.sln. Stop with stop.sh. Logs in run/.
set -e
cd "$(dirname "$0")"
HOST=$(pwd); SITE=$(cd ../src && pwd); ROOT=$(cd ../.. && pwd)
mkdir -p run
export MONO_IOMAP=all
mono "$ROOT/stubs/LicenseServer/bin/Debug/LicenseServer.exe" > run/licenseserver.log 2>&1 &
echo $! > run/licenseserver.pid
fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:9000 > run/fastcgi.log 2>&1 &
echo $! > run/fastcgi.pid
nginx -p "$HOST/" -c nginx.conf
echo "OData service: http://127.0.0.1:8080/odata/ (Basic credentials of the integration user in ../src/Web.config)"
