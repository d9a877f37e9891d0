#!/bin/bash
# Serves a designer page's app folder on 127.0.0.1 only: mono-fastcgi-server4 behind nginx-light.
# Usage: ./serve.sh APP_FOLDER PORT   (FastCGI listens on PORT+1). Ctrl-C stops both.
set -e
app=$(cd "$1" && pwd)
port=${2:-8080}
fcgi=$((port + 1))
tmp=$(mktemp -d)
cat > "$tmp/nginx.conf" <<CONF
daemon off;
pid $tmp/nginx.pid;
error_log $tmp/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $tmp;
  server {
    listen 127.0.0.1:$port;
    root $app;
    # The designers' files in App_Data are not served, as IIS keeps that folder hidden.
    location ~* ^/App_Data/ { return 404; }
    location / {
      fastcgi_pass 127.0.0.1:$fcgi;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$app" /socket=tcp:127.0.0.1:$fcgi > "$tmp/fastcgi.log" 2>&1 &
fastcgi=$!
nginx -c "$tmp/nginx.conf" &
web=$!
trap 'kill $fastcgi $web 2>/dev/null; wait; rm -rf "$tmp"' EXIT
trap 'exit 0' INT TERM
echo "http://127.0.0.1:$port/$(cd "$app" && ls *.aspx | head -1)"
wait
