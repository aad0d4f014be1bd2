#!/usr/bin/env bash
# Builds the site and starts it on 127.0.0.1: PostgreSQL with the schema and sample data (loaded when the
# database is new; FRESH=1 makes it anew), fastcgi-mono-server4 behind nginx. Prints the page's address.
# Stand-ins: the sign-in (src/Global.asax.vb) and Mono's VB compiler (stubs/vbnc).
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
port=${PORT:-8080}
fcgi=${FCGI_PORT:-9000}
run=$root/.run
mkdir -p "$run"
cd "$root"

npm install --no-audit --no-fund --silent
mkdir -p src/jqueryui/js src/jqueryui/css/cupertino
cp node_modules/jquery/jquery.js src/jqueryui/js/jquery-1.9.0.js
tail -n +2 node_modules/jquery-ui/jquery-ui.js > src/jqueryui/js/jquery-ui-1.10.0.custom.js
cp node_modules/jquery-ui/themes/cupertino/jquery-ui.css src/jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css
cp -r node_modules/jquery-ui/themes/cupertino/images src/jqueryui/css/cupertino/
mkdir -p src/CSS
cp node_modules/jquery-datetimepicker/jquery.datetimepicker.css src/CSS/
dotnet build src/App.vbproj -nologo -v q

for p in "$run"/*.pid; do [ -f "$p" ] && { kill "$(cat "$p")" 2>/dev/null || true; }; rm -f "$p"; done
sleep 1
pg_ctlcluster 15 main start 2>/dev/null || pg_ctlcluster 15 main status >/dev/null
pg() { runuser -u postgres -- psql -v ON_ERROR_STOP=1 -qtA "$@"; }
[ "${FRESH:-0}" = 1 ] && pg -c "DROP DATABASE IF EXISTS cas WITH (FORCE)"
[ -n "$(pg -c "SELECT 1 FROM pg_roles WHERE rolname = 'cas'")" ] || pg -c "CREATE ROLE cas LOGIN PASSWORD 'cas'"
if [ -z "$(pg -c "SELECT 1 FROM pg_database WHERE datname = 'cas'")" ]; then
    pg -c "CREATE DATABASE cas OWNER cas"
    PGPASSWORD=cas psql -v ON_ERROR_STOP=1 -q -h localhost -U cas -d cas -f src/App_Data/schema.sql -f src/App_Data/sample.sql
fi

PATH=$root/stubs:$PATH MONO_IOMAP=all setsid fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:$fcgi \
    > "$run/fastcgi.log" 2>&1 < /dev/null &
echo $! > "$run/fastcgi.pid"
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run;
    fastcgi_temp_path $run;
    server {
        listen 127.0.0.1:$port;
        root $root/src;
        location / {
            fastcgi_pass 127.0.0.1:$fcgi;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF
nginx -c "$run/nginx.conf"
url=http://127.0.0.1:$port/Dietary/DietaryBilling.aspx
for i in $(seq 1 120); do
    curl -sf -o /dev/null "$url" && break
    sleep 2
done
curl -sf -o /dev/null "$url"
echo "$url"
