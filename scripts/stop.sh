#!/bin/bash
# Stops what scripts/start.sh started.
RUN=$(cd "$(dirname "$0")/.." && pwd)/run
[ -f "$RUN/nginx.pid" ] && nginx -c "$RUN/nginx.conf" -s stop 2>/dev/null
for p in fastcgi sqlserver; do
  if [ -f "$RUN/$p.pid" ]; then
    kill $(cat "$RUN/$p.pid") 2>/dev/null
    rm -f "$RUN/$p.pid"
  fi
done
pkill -f "fastcgi-mono-server4.*$(dirname "$RUN")" 2>/dev/null
sleep 1
exit 0
