#!/usr/bin/env bash
# Builds the site into site/, starts PostgreSQL and loads db/schema.sql, then serves the site with
# Mono's FastCGI server behind nginx at http://127.0.0.1:${PORT:-8080}/. Run again to restart.
set -euo pipefail
cd "$(dirname "$0")"
site=$(pwd)/site run=$(pwd)/run port=${PORT:-8080}

mkdir -p "$run"
for pid in "$run"/*.pid; do [ -f "$pid" ] && { kill "$(cat "$pid")" 2>/dev/null || true; }; rm -f "$pid"; done
npm ci --no-audit --no-fund --silent
rm -rf "$site" && mkdir -p "$site/App_Data" "$site/js" "$site/CSS" "$site/jqueryui/css"
dotnet build src/App.vbproj -c Release -o "$site/bin" -v quiet -nologo
cp -r src/Web.config src/css src/img "$site/"
cp node_modules/jquery/dist/jquery.min.js node_modules/jquery-ui/dist/jquery-ui.min.js "$site/js/"
cp -r node_modules/jquery-ui-themes/themes/cupertino "$site/jqueryui/css/"
mv "$site/jqueryui/css/cupertino/jquery-ui.min.css" "$site/jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
cp node_modules/jquery-datetimepicker/build/jquery.datetimepicker.min.css "$site/CSS/jquery.datetimepicker.css"

service postgresql start
as_postgres() { su postgres -c "cd /; $1"; }
as_postgres "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname = 'cas'\"" | grep -q 1 || as_postgres "psql -qc \"CREATE ROLE cas LOGIN PASSWORD 'cas'\""
as_postgres "psql -tAc \"SELECT 1 FROM pg_database WHERE datname = 'cas'\"" | grep -q 1 || as_postgres "createdb -O cas cas"
PGPASSWORD=cas PGOPTIONS=--client-min-messages=warning psql -q -h localhost -U cas -d cas -f db/schema.sql

nohup fastcgi-mono-server4 /applications=/:"$site"/ /socket=tcp:127.0.0.1:9000 >"$run/fastcgi.log" 2>&1 &
echo $! >"$run/fastcgi.pid"
sed -e "s|@SITE@|$site|g" -e "s|@RUN@|$run|g" -e "s|@PORT@|$port|g" nginx.conf >"$run/nginx.conf"
nginx -c "$run/nginx.conf"
for _ in $(seq 60); do
  curl -s -o /dev/null -f "http://127.0.0.1:$port/SignIn.aspx" && { echo "Serving http://127.0.0.1:$port/"; exit 0; }
  sleep 1
done
echo "The site did not answer; see $run/fastcgi.log" >&2
exit 1
