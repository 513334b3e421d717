#!/usr/bin/env bash
# Builds App.vbproj and serves the site folder (default src) on 127.0.0.1:$PORT (default 8080)
# through nginx and Mono's FastCGI server; stopping it stops both.
set -e
cd "$(dirname "$0")"
site=$(realpath "${1:-src}")
port=${PORT:-8080}
dotnet build src/App.vbproj -nologo -v:q -o "$site/bin"
run=$(mktemp -d)
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$port;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME $site\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:$((port + 1));
    }
  }
}
CONF
PATH="$PWD/stubs:$PATH" fastcgi-mono-server4 --applications=/:"$site" --socket=tcp:127.0.0.1:$((port + 1)) &
nginx -e "$run/error.log" -c "$run/nginx.conf" -g 'daemon off;' &
trap 'kill $(jobs -p) 2>/dev/null; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
wait
