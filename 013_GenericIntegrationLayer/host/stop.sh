#!/usr/bin/env bash
# Stops what start.sh started.
cd "$(dirname "$0")"
nginx -p "$(pwd)/" -c nginx.conf -s stop 2>/dev/null
# waits for each to end, so that a start right after finds its port free
for p in fastcgi licenseserver; do
  if [ -f run/$p.pid ]; then pid=$(cat run/$p.pid); kill $pid 2>/dev/null; while kill -0 $pid 2>/dev/null; do sleep 0.2; done; fi
  rm -f run/$p.pid
done
true
