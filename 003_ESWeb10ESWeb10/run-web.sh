#!/usr/bin/env bash
# Starts the web application (003) on 127.0.0.1: nginx in front of mono-fastcgi-server4.
#   WEB_PORT=8080 003_ESWeb10ESWeb10/run-web.sh        start (http://127.0.0.1:$WEB_PORT/)
#   WEB_PORT=8080 003_ESWeb10ESWeb10/run-web.sh stop   stop what it started
# Needs: apt packages mono-fastcgi-server4, nginx-light; the app built first
# (dotnet build 003_ESWeb10ESWeb10/src/ESWeb10ESWeb10.vbproj builds into web/bin).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
root=$here/web
port=${WEB_PORT:-8080}
fcgi=${WEB_FCGI_PORT:-$((port + 1))}
run=${TMPDIR:-/tmp}/esweb-$port

stop() {
  for p in nginx fastcgi; do
    [ -f "$run/$p.pid" ] || continue
    pid=$(cat "$run/$p.pid")
    kill "$pid" 2>/dev/null || true
    # Wait until it has ended (and freed its port): at most 20 s, then kill it.
    for _ in $(seq 1 100); do kill -0 "$pid" 2>/dev/null || break; sleep 0.2; done
    kill -9 "$pid" 2>/dev/null || true
    rm -f "$run/$p.pid"
  done
}
if [ "${1:-}" = stop ]; then stop; exit 0; fi
stop
[ -f "$root/bin/ESWeb10.dll" ] || { echo "build first: dotnet build $here/src/ESWeb10ESWeb10.vbproj" >&2; exit 1; }
mkdir -p "$run" "$root/chart" "$root/App_Data"

cat > "$run/nginx.conf" <<CONF
worker_processes 1;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events { worker_connections 64; }
http {
  include /etc/nginx/mime.types;
  access_log off;
  client_body_temp_path $run/body;
  fastcgi_temp_path $run/fastcgi;
  proxy_temp_path $run/proxy;
  uwsgi_temp_path $run/uwsgi;
  scgi_temp_path $run/scgi;
  server {
    listen 127.0.0.1:$port;
    root $root;
    index index.aspx;
    location ~ /(bin|App_Data)/ { deny all; }
    # A page that the code names in another case than its file's (newCaseByXl's presave.aspx), and the folder main as the
    # code names it after a save (../Main/todoViews.aspx).
    rewrite ^(.*)/presave\.aspx\$ \$1/preSave.aspx;
    rewrite ^/Main/(.*)\$ /main/\$1;
    location ~ \.(aspx|asax|axd)\$ {
      fastcgi_pass 127.0.0.1:$fcgi;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF

TMPDIR="$run" MONO_IOMAP= nohup fastcgi-mono-server4 --applications=/:"$root" --socket=tcp:127.0.0.1:$fcgi \
  --logfile="$run/fastcgi.log" > "$run/fastcgi.out" 2>&1 &
echo $! > "$run/fastcgi.pid"
nginx -c "$run/nginx.conf" -e "$run/nginx-error.log"

# The first page compiles the site; wait until it answers.
for _ in $(seq 1 120); do
  case $(curl -s -o /dev/null -m 60 -w '%{http_code}' "http://127.0.0.1:$port/index.aspx" || true) in
    000 | 502 | 503 | 504) sleep 1 ;;
    *) echo "web app: http://127.0.0.1:$port/"; exit 0 ;;
  esac
done
echo "web app did not answer; see $run" >&2; exit 1
