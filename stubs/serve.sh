#!/usr/bin/env bash
# Serves the vendor web service stand-in (stubs/VendorService) at http://127.0.0.1:8081/ through
# fastcgi-mono-server4 behind nginx, as ../shared/NOTES.md describes.
#   stubs/serve.sh start | stop
set -euo pipefail
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=/tmp/sydara-serve
stop() {
  [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
  pkill -f "fastcgi-mono-server4.exe.*socket=tcp:127.0.0.1:900[01]" 2>/dev/null || true
  rm -f "$RUN/nginx.pid"
}
if [ "${1:-start}" = stop ]; then stop; exit 0; fi
stop
mkdir -p "$RUN"
site() { # port, fastcgi port, folder
  echo "server { listen 127.0.0.1:$1; root $3; index Default.aspx;
    location / { fastcgi_pass 127.0.0.1:$2; include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; fastcgi_param PATH_INFO \"\"; } }"
}
cat > "$RUN/nginx.conf" <<CONF
daemon on; pid $RUN/nginx.pid; error_log $RUN/error.log;
events {}
http {
  access_log $RUN/access.log; client_body_temp_path $RUN/body; fastcgi_temp_path $RUN/fastcgi;
  proxy_temp_path $RUN/proxy; uwsgi_temp_path $RUN/uwsgi; scgi_temp_path $RUN/scgi;
  $(site 8081 9001 "$ROOT/stubs/VendorService")
}
CONF
(cd "$ROOT/stubs/VendorService" && setsid fastcgi-mono-server4 /applications=/:. /socket=tcp:127.0.0.1:9001 > "$RUN/vendor.log" 2>&1 &)
nginx -c "$RUN/nginx.conf"
for i in $(seq 60); do
  curl -sf -o /dev/null http://127.0.0.1:8081/webservices/webservice.asmx && exit 0
  sleep 1
done
echo "the vendor stand-in did not answer; see $RUN" >&2; exit 1
