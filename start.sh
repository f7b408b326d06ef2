#!/usr/bin/env bash
# Builds the site, creates its database from src/Schema.sql when missing, and serves it on
# 127.0.0.1:$PORT (default 8080): nginx in front of fastcgi-mono-server4, until stopped.
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD
port=${PORT:-8080}
dotnet build src/App.vbproj -nologo -v q
dotnet build stubs/SignIn/SignIn.vbproj -nologo -v q
mkdir -p src/App_Data
[ -f src/App_Data/Security.db ] || sqlite3 src/App_Data/Security.db < src/Schema.sql
run=$(mktemp -d)
cat > "$run/nginx.conf" <<EOF
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$port;
    root $root/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$((port + 1));
    }
  }
}
EOF
trap 'kill $(jobs -p) 2>/dev/null; rm -rf "$run"' EXIT
fastcgi-mono-server4 --applications=/:"$root/src" --socket=tcp:127.0.0.1:$((port + 1)) &
nginx -c "$run/nginx.conf" -g 'daemon off;' &
echo "Serving http://127.0.0.1:$port/passwords/shared/viewpendingaccessrequests.aspx (sign in: http://127.0.0.1:$port/signin.aspx)"
wait
