#!/usr/bin/env bash
# ./run.sh start  installs what is missing, loads a fresh database with the seed, builds, and serves the
#                 page on http://127.0.0.1:8080 until stopped (Ctrl+C).
# ./run.sh test   does the same with the site in the background, then builds and runs the tests.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
run=$top/.run
mode=${1:-start}

if ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null || ! command -v pg_ctlcluster >/dev/null || ! command -v mcs >/dev/null; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel mono-fastcgi-server4 nginx postgresql >/dev/null
fi

# PostgreSQL: a fresh database with the schema and the seed.
pg_lsclusters -h | grep -q . || pg_createcluster 15 main >/dev/null
pg_ctlcluster "$(pg_lsclusters -h | awk 'NR==1{print $1}')" main start 2>/dev/null || true
for i in $(seq 30); do su postgres -c "pg_isready -q -h 127.0.0.1" && break; sleep 1; done
su postgres -c "psql -q -v ON_ERROR_STOP=1" <<'SQL'
SELECT 'CREATE ROLE labresult LOGIN PASSWORD ''labresult''' WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'labresult')\gexec
DROP DATABASE IF EXISTS labresult WITH (FORCE);
CREATE DATABASE labresult OWNER labresult;
SQL
PGPASSWORD=labresult psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U labresult -d labresult -f "$top/db/schema.sql" -f "$top/db/seed.sql" >/dev/null

# Client libraries and the build.
(cd "$top/src" && { [ -d node_modules/jquery-ui ] || npm ci --no-audit --no-fund --loglevel=error; })
dotnet build "$top/src/App.vbproj" -nologo -v q

# The site: Mono's FastCGI server behind nginx on 127.0.0.1:8080; stubs/ puts the vbnc stand-in on PATH.
mkdir -p "$run"
pkill -f "fastcgi-mono-server4.*127.0.0.1:9000" 2>/dev/null || true
[ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log $run/nginx-access.log;
  client_body_temp_path $run/tmp; proxy_temp_path $run/tmp; fastcgi_temp_path $run/tmp; uwsgi_temp_path $run/tmp; scgi_temp_path $run/tmp;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:8080;
    root $top/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
CONF
mkdir -p "$run/tmp"
export PATH="$top/stubs:$PATH" MONO_IOMAP=all
fastcgi-mono-server4 /applications=/:"$top/src/" /socket=tcp:127.0.0.1:9000 >"$run/mono.log" 2>&1 &
nginx -c "$run/nginx.conf" &
for i in $(seq 120); do curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx && break; sleep 2; done
curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx || { echo "the site did not start; see $run/mono.log"; exit 1; }
echo "Serving http://127.0.0.1:8080/Login.aspx"

if [ "$mode" = test ]; then
  trap 'pkill -f "fastcgi-mono-server4.*127.0.0.1:9000"; kill "$(cat "$run/nginx.pid")"' EXIT
  dotnet build "$top/tests/Tests.vbproj" -nologo -v q
  set +e
  mono "$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" "$top/tests/bin/Tests.dll" | tee "$run/tests.log"
  status=${PIPESTATUS[0]}
  awk -F'[:,] *' '/Total:/ { print $2 - $4 - $6 - $8 " passed, " $4 + $6 " failed, " $8 " skipped" }' "$run/tests.log"
  exit "$status"
else
  wait
fi
