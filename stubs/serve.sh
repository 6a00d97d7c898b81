#!/usr/bin/env bash
# Serves, through fastcgi-mono-server4 behind nginx (../shared/NOTES.md):
#   http://127.0.0.1:8080/  the SydaRa.Web example site (examples/SydaRaWeb)
#   http://127.0.0.1:8081/  the vendor web service stand-in (stubs/VendorService)
# and starts the SMTP stand-in on 127.0.0.1:25, printing each message to $SMTP_LOG.
#   stubs/serve.sh start | stop
set -euo pipefail
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=/tmp/sydara-serve
SMTP_LOG=${SMTP_LOG:-$RUN/smtp.log}
stop() {
  [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
  pkill -f "fastcgi-mono-server4.exe.*socket=tcp:127.0.0.1:900[01]" 2>/dev/null || true
  pkill -f "aiosmtpd -n -l 127.0.0.1:25" 2>/dev/null || true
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
  # A full error log (past 1,000,000 bytes, more once encoded) is uploaded in one request.
  client_max_body_size 16m;
  $(site 8080 9000 "$ROOT/examples/SydaRaWeb")
  $(site 8081 9001 "$ROOT/stubs/VendorService")
}
CONF
# Each server runs in its site's folder, where the site's relative settings (DataFolder) point.
(cd "$ROOT/examples/SydaRaWeb" && MONO_IOMAP=all setsid fastcgi-mono-server4 /applications=/:. /socket=tcp:127.0.0.1:9000 > "$RUN/site.log" 2>&1 &)
(cd "$ROOT/stubs/VendorService" && setsid fastcgi-mono-server4 /applications=/:. /socket=tcp:127.0.0.1:9001 > "$RUN/vendor.log" 2>&1 &)
(setsid /usr/bin/python3 -u -m aiosmtpd -n -l 127.0.0.1:25 > "$SMTP_LOG" 2>&1 &)
nginx -c "$RUN/nginx.conf"
for url in http://127.0.0.1:8081/webservices/webservice.asmx http://127.0.0.1:8080/Content.aspx; do
  for i in $(seq 90); do
    curl -sf -o /dev/null "$url" && continue 2
    sleep 1
  done
  echo "$url did not answer; see $RUN" >&2; exit 1
done
