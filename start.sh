#!/bin/bash
# Builds what is not built and starts the portal under /TornezoDirect on 127.0.0.1:
# the SQL Server stand-in, mono-fastcgi-server4 with the site, and nginx in front of it.
# Settings: LORVALIN_PORT (web, 8080), LORVALIN_FCGI_PORT (9000), LORVALIN_SQL_PORT (14330),
# LORVALIN_ENTERPRISE_MODE (ENTERPRISE_MODE_ in the site's registry; left as it is when unset).
# stop.sh stops what this started, by the process ids written to run/.
set -e
ROOT="$(cd "$(dirname "$0")" && pwd)"
PORT="${LORVALIN_PORT:-8080}"
FCGI_PORT="${LORVALIN_FCGI_PORT:-9000}"
SQL_PORT="${LORVALIN_SQL_PORT:-14330}"
RUN="$ROOT/run"
SITE="$ROOT/site"
mkdir -p "$RUN/nginx" "$RUN/registry"
[ -f "$RUN/site.pid" ] && "$ROOT/stop.sh"

# Build: the four parts into site/ and site/bin/, and the stand-ins.
dotnet build "$ROOT/LorvaLin.Pages/LorvaLin.Pages.vbproj" -nologo -v q -clp:ErrorsOnly
bash "$ROOT/stubs/build.sh"
sed -i "s/Data Source=127.0.0.1,[0-9]*;/Data Source=127.0.0.1,$SQL_PORT;/" "$SITE/Web.config"

# Enterprise mode lives in HKLM\SOFTWARE\HONEYWELL\7810PC; Mono keeps HKLM under MONO_REGISTRY_PATH.
export MONO_REGISTRY_PATH="$RUN/registry"
if [ -n "$LORVALIN_ENTERPRISE_MODE" ]; then
  KEY="$RUN/registry/LocalMachine/software/honeywell/7810pc"
  mkdir -p "$KEY"
  printf '<values>\n  <value name="ENTERPRISE_MODE_" type="string">%s</value>\n</values>\n' "$LORVALIN_ENTERPRISE_MODE" > "$KEY/values.xml"
fi
export MONO_IOMAP=all

# SQL Server stand-in, and the ODBC DSN PC7810 that points at it.
. "$ROOT/stubs/start.sh"

# The site, hosted by mono-fastcgi-server4 behind nginx.
nohup fastcgi-mono-server4 /applications=/TornezoDirect:"$SITE" /socket=tcp:127.0.0.1:$FCGI_PORT \
  > "$RUN/site.log" 2>&1 &
echo $! > "$RUN/site.pid"
cat > "$RUN/nginx/nginx.conf" <<CONF
daemon off;
pid $RUN/nginx/nginx.pid;
error_log $RUN/nginx/error.log;
events { worker_connections 64; }
http {
  access_log $RUN/nginx/access.log;
  client_body_temp_path $RUN/nginx/body;
  fastcgi_temp_path $RUN/nginx/fastcgi;
  proxy_temp_path $RUN/nginx/proxy;
  uwsgi_temp_path $RUN/nginx/uwsgi;
  scgi_temp_path $RUN/nginx/scgi;
  server {
    listen 127.0.0.1:$PORT;
    root $SITE;
    location = / { return 302 /TornezoDirect/Default.aspx; }
    location /TornezoDirect {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
CONF
nohup nginx -c "$RUN/nginx/nginx.conf" > "$RUN/nginx/stdout.log" 2>&1 &
echo $! > "$RUN/nginx.pid"

# Ready when the login page answers (the first request compiles the markup).
for i in $(seq 1 120); do
  if curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$PORT/TornezoDirect/Login.aspx" | grep -q '^[23]'; then
    echo "LorvaLin: http://127.0.0.1:$PORT/TornezoDirect/Login.aspx"
    exit 0
  fi
  sleep 1
done
echo "LorvaLin did not answer; see $RUN/site.log" >&2
exit 1
