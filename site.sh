#!/usr/bin/env bash
# The New Appointment page of the patient portal on Mono: fastcgi-mono-server4 behind nginx on 127.0.0.1.
#   ./site.sh build              build src/App.vbproj and fetch jQuery
#   ./site.sh start [root]       build, then serve the site folder (default src/) on http://127.0.0.1:$PORT (default 8080)
#   ./site.sh stop               stop the site on $PORT
#   ./site.sh test               build, run the tests against a fresh copy of the site and its seed database
set -euo pipefail
cd "$(dirname "$0")"
TOP=$(pwd)
PORT=${PORT:-8080}
RUN=${RUN_DIR:-/tmp/portal-site-$PORT}
export MONO_IOMAP=all

build() {
  [ -d node_modules/jquery ] || npm install --no-audit --no-fund --silent
  mkdir -p src/PP/js && cp node_modules/jquery/dist/jquery.min.js src/PP/js/
  dotnet build src/App.vbproj -nologo -v q
}

stop() {
  for p in "$RUN/mono.pid" "$RUN/nginx.pid"; do
    [ -f "$p" ] && kill "$(cat "$p")" 2>/dev/null || true
    rm -f "$p"
  done
}

start() {
  local root
  root=$(cd "${1:-src}" && pwd)
  stop
  mkdir -p "$RUN"
  local fcgi=$((PORT + 1000))
  cat > "$RUN/nginx.conf" <<CONF
worker_processes 1;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events { worker_connections 64; }
http {
  include /etc/nginx/mime.types;
  access_log $RUN/nginx-access.log;
  client_body_temp_path $RUN/body; fastcgi_temp_path $RUN/fcgi; proxy_temp_path $RUN/proxy;
  uwsgi_temp_path $RUN/uwsgi; scgi_temp_path $RUN/scgi;
  server {
    listen 127.0.0.1:$PORT;
    root $root;
    location ~* \.(js|css|png|gif|jpg)\$ { try_files \$uri =404; }
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$fcgi;
    }
  }
}
CONF
  nohup fastcgi-mono-server4 --applications=/:"$root" --socket=tcp:127.0.0.1:$fcgi \
    --logfile="$RUN/mono.log" > "$RUN/mono.out" 2>&1 &
  echo $! > "$RUN/mono.pid"
  nginx -p "$RUN" -c "$RUN/nginx.conf" -g "user $(id -un);" 2>/dev/null || nginx -p "$RUN" -c "$RUN/nginx.conf"
  for _ in $(seq 1 120); do
    curl -sf -o /dev/null -m 60 "http://127.0.0.1:$PORT/Login.aspx" && break
    sleep 1
  done
  echo "Serving $root on http://127.0.0.1:$PORT/PP/NewAppointment.aspx (sign in at /Login.aspx)"
}

case "${1:-}" in
  build) build ;;
  start) build; start "${2:-src}" ;;
  stop) stop ;;
  test)
    build
    dotnet build tests/App.Tests.vbproj -nologo -v q
    site=$(mktemp -d /tmp/portal-test.XXXXXX)
    cp -r src/. "$site/"
    rm -rf "$site/App_Data/portal.db" "$site/App_Data/Mail" "$site/App_Data/Logs" "$site/obj"
    export PORT=${TEST_PORT:-8099} RUN_DIR=$site.run
    RUN=$RUN_DIR
    start "$site"
    trap stop EXIT
    status=0
    SITE_URL="http://127.0.0.1:$PORT" SITE_ROOT="$site" \
      mono "$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/nunit.consolerunner/*/tools | tail -1)/nunit3-console.exe" \
      tests/bin/App.Tests.dll --noresult --noheader "${@:2}" | tee "$site.run/tests.out" || status=$?
    # The runner's summary as one line: "N passed, N failed".
    sed -n 's/.*Test Count: [0-9]*, Passed: \([0-9]*\), Failed: \([0-9]*\).*/\1 passed, \2 failed/p' "$site.run/tests.out"
    exit $status
    ;;
  *) echo "usage: $0 build|start [root]|stop|test" >&2; exit 2 ;;
esac
