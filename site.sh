#!/bin/bash
# bash site.sh start: installs what the site needs, builds it, loads the database and starts the site on 127.0.0.1:8080.
# bash site.sh test:  the same, then runs the tests against it and stops the site.
set -e
cd "$(dirname "$0")"
ROOT=$PWD RUN=$PWD/.run
mkdir -p "$RUN"
PKGS="mono-fastcgi-server4 nginx-light postgresql libmono-system-web-extensions4.0-cil curl"
if ! dpkg -s $PKGS >/dev/null 2>&1; then
  apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q $PKGS
fi
(cd src && npm install --no-audit --no-fund --silent)
dotnet build src/App.vbproj -nologo -v q
kill $(cat "$RUN"/*.pid 2>/dev/null) 2>/dev/null || true; rm -f "$RUN"/*.pid
service postgresql start
su postgres -c "psql -q" <<'SQL'
DO $$ BEGIN CREATE ROLE cas LOGIN PASSWORD 'cas'; EXCEPTION WHEN duplicate_object THEN NULL; END $$;
DROP DATABASE IF EXISTS cas WITH (FORCE);
CREATE DATABASE cas OWNER cas;
SQL
PGPASSWORD=cas psql -q -h 127.0.0.1 -U cas -d cas -f src/App_Data/schema.sql -f src/App_Data/data.sql
fastcgi-mono-server4 /applications=/:"$ROOT/src/" /socket=tcp:127.0.0.1:9000 </dev/null >"$RUN/fastcgi.log" 2>&1 &
echo $! >"$RUN/fastcgi.pid"
cat >"$RUN/nginx.conf" <<CONF
daemon off; pid $RUN/nginx.pid; error_log $RUN/nginx.log;
events {}
http { access_log off; server { listen 127.0.0.1:8080; root $ROOT/src;
  location / { fastcgi_pass 127.0.0.1:9000; include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO ""; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; } } }
CONF
nginx -c "$RUN/nginx.conf" </dev/null >/dev/null 2>&1 &
for i in $(seq 90); do curl -sf -o /dev/null http://127.0.0.1:8080/stubs/Login.aspx && break; sleep 2; done
echo "Sign in at http://127.0.0.1:8080/stubs/Login.aspx?UserCode=U001"
if [ "$1" = test ]; then
  trap 'kill $(cat "$RUN"/*.pid) 2>/dev/null' EXIT
  dotnet test tests
fi
