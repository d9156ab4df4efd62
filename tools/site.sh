#!/usr/bin/env bash
# Serves an ASP.NET web root on 127.0.0.1:PORT: fastcgi-mono-server4 on PORT+1000 behind nginx.
#   bash tools/site.sh start WEBROOT PORT   starts both in the background and returns once the site answers
#   bash tools/site.sh stop PORT            stops them
set -u
here=$(cd "$(dirname "$0")/.." && pwd)
case "${1:-}" in
start)
  root=$(cd "$2" && pwd) || exit 1
  port=$3; fcgi=$((port + 1000)); run=/tmp/jalmenia-site-$port
  bash "$0" stop "$port"
  mkdir -p "$run"
  # MONO_IOMAP lets the sites' backslash paths work; stubs/vbnc stands in for the VB page compiler.
  export MONO_IOMAP=all PATH="$here/stubs/vbnc:$PATH"
  cat > "$run/nginx.conf" <<EOF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log off;
  client_body_temp_path $run/body;
  fastcgi_temp_path $run/fastcgi;
  proxy_temp_path $run/proxy;
  uwsgi_temp_path $run/uwsgi;
  scgi_temp_path $run/scgi;
  server {
    listen 127.0.0.1:$port;
    root $root;
    index Default.aspx;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$fcgi;
    }
  }
}
EOF
  setsid fastcgi-mono-server4 --applications=/:"$root" --socket=tcp:127.0.0.1:$fcgi >"$run/fastcgi.log" 2>&1 < /dev/null &
  echo $! > "$run/fastcgi.pid"
  setsid nginx -c "$run/nginx.conf" >"$run/nginx.log" 2>&1 < /dev/null &
  echo $! > "$run/nginx.pid2"
  for i in $(seq 1 120); do
    if curl -sf -o /dev/null --max-time 60 "http://127.0.0.1:$port/"; then echo "serving $root on http://127.0.0.1:$port/"; exit 0; fi
    sleep 0.5
  done
  echo "the site did not answer; see $run" >&2; exit 1 ;;
stop)
  run=/tmp/jalmenia-site-$2
  for f in "$run/nginx.pid2" "$run/fastcgi.pid"; do
    [ -f "$f" ] && kill -- -"$(cat "$f")" 2>/dev/null; rm -f "$f"
  done
  exit 0 ;;
*)
  echo "usage: bash tools/site.sh start WEBROOT PORT | stop PORT" >&2; exit 2 ;;
esac
