#!/bin/bash
# ./samm.sh build | start | test
#   build: compiles every part and lays out the site folder (bin/, markup, Web.config).
#   start: builds, creates the SQLite database from the schema when absent, serves the site on 127.0.0.1:$SAMM_PORT.
#   test:  builds, starts a site of its own on a fresh database, runs the NUnit tests, stops the site.
set -e
cd "$(dirname "$0")"
ROOT=$PWD
SITE=${SAMM_SITE:-$ROOT/site}
PORT=${SAMM_PORT:-8080}
export MONO_IOMAP=all

build() {
  dotnet build App/App.vbproj -nologo -v q -clp:ErrorsOnly
  rm -rf "$SITE/bin" && mkdir -p "$SITE/bin" "$SITE/App_Data" "$SITE/tmp"
  cp App/bin/Debug/*.dll "$SITE/bin/"
  cp App/Web.config App/*.as[pcm]x samm*/*.as[pcm]x "$SITE/"
}

serve() {
  [ -f "$SITE/App_Data/samm.db" ] || sqlite3 "$SITE/App_Data/samm.db" < App/schema.sql
  cat > "$SITE/nginx.conf" <<CONF
daemon off; pid $SITE/tmp/nginx.pid; error_log $SITE/tmp/nginx.log;
events {}
http {
  access_log off; client_body_temp_path $SITE/tmp; fastcgi_temp_path $SITE/tmp;
  proxy_temp_path $SITE/tmp; uwsgi_temp_path $SITE/tmp; scgi_temp_path $SITE/tmp;
  server {
    listen 127.0.0.1:$PORT;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME $SITE\$fastcgi_script_name;
      fastcgi_index inicio.aspx;
      fastcgi_pass 127.0.0.1:$((PORT + 1));
    }
  }
}
CONF
  fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:$((PORT + 1)) > "$SITE/tmp/mono.log" 2>&1 &
  nginx -c "$SITE/nginx.conf" &
}

case "$1" in
  build) build ;;
  start)
    build
    serve
    echo "http://127.0.0.1:$PORT/inicio.aspx"
    trap 'kill $(jobs -p) 2>/dev/null' EXIT INT TERM
    wait ;;
  test)
    export SAMM_SITE=$ROOT/site/pruebas SAMM_PORT=${SAMM_TEST_PORT:-8090}
    SITE=$SAMM_SITE PORT=$SAMM_PORT
    build
    rm -f "$SITE/App_Data/samm.db"
    serve
    trap 'kill $(jobs -p) 2>/dev/null' EXIT
    dotnet build tests/tests.vbproj -nologo -v q -clp:ErrorsOnly
    for i in $(seq 60); do curl -s -o /dev/null "http://127.0.0.1:$PORT/elementosParaConsultar.asmx" && break; sleep 1; done
    mono ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe tests/bin/Debug/tests.dll --noresult ;;
  *) echo "usage: $0 build|start|test"; exit 2 ;;
esac
