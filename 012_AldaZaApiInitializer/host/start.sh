#!/usr/bin/env bash
# Runs the sample-creation console (012) under Mono from its output folder, after starting the licence
# server stand-in (stubs/LicenseServer) at the address its App.config names, unless one already listens
# there; stops the stand-in it started at the end.
# Build first: dotnet build RnD.sln. The run ends in BusinessException "No server license is available!".
cd "$(dirname "$0")/../.."
export MONO_IOMAP=all
listening() { (exec 3<>/dev/tcp/127.0.0.1/8733) 2>/dev/null; }
if ! listening; then
  mono stubs/LicenseServer/bin/Debug/LicenseServer.exe &
  LS=$!
  trap 'kill $LS 2>/dev/null' EXIT
  for i in $(seq 50); do listening && break; sleep 0.2; done
fi
cd 012_AldaZaApiInitializer/src/bin/Debug && mono AldaZa.ApiInitializer.exe
