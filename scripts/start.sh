#!/bin/bash
# Builds and starts the site on http://127.0.0.1:${BV_PORT:-8080}/ : the SQL Server stand-in
# (stubs/SqlServer, port 14330 as Web.config says), Mono's FastCGI server and nginx in front.
# BV_RESET=1 loads App_Data/BrisaVia.sql into a fresh database. Stop it with scripts/stop.sh.
set -e
# Close inherited descriptors (e.g. a caller's lock file) so the servers don't keep them open.
for fd in $(ls /proc/$$/fd); do [ "$fd" -gt 2 ] && eval "exec $fd>&-" 2>/dev/null; done
ROOT=$(cd "$(dirname "$0")/.." && pwd)
SITE=$ROOT/BrisaViaWeb/src
RUN=$ROOT/run
PORT=${BV_PORT:-8080}
FCGI_PORT=${BV_FCGI_PORT:-9000}
mkdir -p "$RUN/tmp"
bash "$ROOT/scripts/stop.sh" >/dev/null 2>&1 || true

dotnet build "$ROOT/stubs/SqlServer" -c Release -v q -nologo >"$RUN/build.log"
dotnet build "$SITE" -v q -nologo >>"$RUN/build.log"

wait_for() { # port, what
  for i in $(seq 1 120); do
    (echo >/dev/tcp/127.0.0.1/$1) 2>/dev/null && return 0
    sleep 0.5
  done
  echo "$2 did not start; see $RUN" >&2; exit 1
}

INIT=""
if [ ! -f "$RUN/BrisaVia.db" ] || [ "$BV_RESET" = 1 ]; then INIT="--init $SITE/App_Data/BrisaVia.sql"; fi
nohup dotnet "$ROOT/stubs/SqlServer/bin/Release/net10.0/SqlServer.dll" --port 14330 --db "$RUN/BrisaVia.db" $INIT >"$RUN/sqlserver.log" 2>&1 &
echo $! >"$RUN/sqlserver.pid"
wait_for 14330 "The SQL Server stand-in"

export MONO_IOMAP=all
# Mono's per-path configuration cache hangs the server once it starts evicting (past 100 paths).
export MONO_ASPNET_WEBCONFIG_CACHESIZE=100000
nohup fastcgi-mono-server4 /socket=tcp:127.0.0.1:$FCGI_PORT /applications=/:"$SITE" /printlog >"$RUN/fastcgi.log" 2>&1 &
echo $! >"$RUN/fastcgi.pid"
wait_for $FCGI_PORT "fastcgi-mono-server4"

cat >"$RUN/nginx.conf" <<CONF
worker_processes 1;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events { worker_connections 256; }
http {
  include /etc/nginx/mime.types;
  access_log $RUN/nginx-access.log;
  client_body_temp_path $RUN/tmp/body;
  fastcgi_temp_path $RUN/tmp/fastcgi;
  proxy_temp_path $RUN/tmp/proxy;
  uwsgi_temp_path $RUN/tmp/uwsgi;
  scgi_temp_path $RUN/tmp/scgi;
  client_max_body_size 20m;
  charset utf-8;
  server {
    listen 127.0.0.1:$PORT;
    root $SITE;
    location ~* ^/(bin|obj|App_Data)/ { return 404; }
    location / {
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_read_timeout 180s;
    }
  }
}
CONF
nginx -c "$RUN/nginx.conf"
wait_for $PORT "nginx"
# The first request compiles the site; make it here rather than in a visitor's time.
curl -s -o /dev/null --max-time 300 "http://127.0.0.1:$PORT/Admin_Login.aspx" || true
echo "BrisaVia runs on http://127.0.0.1:$PORT/ (back office: /Admin_Login.aspx)"
