#!/usr/bin/env bash
# Starts the back end on loopback: nginx on $BACKEND_PORT hands every request over FastCGI to one
# fastcgi-mono-server4 on $BACKEND_FASTCGI_PORT, serving / from CylaTiaWebIIS/src and
# /WebServices from FenlaRex/src. Its settings, with their defaults:
#   BACKEND_PORT=8080  BACKEND_FASTCGI_PORT=9000  BACKEND_RUN=./run (configuration, logs, process ids)
#   CYLATIA_STORE=$BACKEND_RUN/store.xml       the administration store (stubs/CylaTia.Administration)
#   MONO_REGISTRY_PATH=$BACKEND_RUN/registry   Mono's registry (HKEY_LOCAL_MACHINE)
#   MONO_EVENTLOG_TYPE=local:$BACKEND_RUN/eventlog
# stop.sh stops what it started.
set -eu
top=$(cd "$(dirname "$0")" && pwd)
BACKEND_PORT=${BACKEND_PORT:-8080}
BACKEND_FASTCGI_PORT=${BACKEND_FASTCGI_PORT:-9000}
BACKEND_RUN=$(mkdir -p "${BACKEND_RUN:-$top/run}" && cd "${BACKEND_RUN:-$top/run}" && pwd)
export CYLATIA_STORE=${CYLATIA_STORE:-$BACKEND_RUN/store.xml}
export MONO_REGISTRY_PATH=${MONO_REGISTRY_PATH:-$BACKEND_RUN/registry}
export MONO_EVENTLOG_TYPE=${MONO_EVENTLOG_TYPE:-local:$BACKEND_RUN/eventlog}
export LD_LIBRARY_PATH=$top/stubs/HTTPMailLib/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}

cat > "$BACKEND_RUN/nginx.conf" <<CONF
pid $BACKEND_RUN/nginx.pid;
error_log $BACKEND_RUN/nginx.log;
events { worker_connections 64; }
http {
    access_log off;
    client_body_temp_path $BACKEND_RUN/nginx-body;
    fastcgi_temp_path $BACKEND_RUN/nginx-fastcgi;
    proxy_temp_path $BACKEND_RUN/nginx-proxy;
    uwsgi_temp_path $BACKEND_RUN/nginx-uwsgi;
    scgi_temp_path $BACKEND_RUN/nginx-scgi;
    server {
        listen 127.0.0.1:$BACKEND_PORT;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_read_timeout 300s;
            fastcgi_pass 127.0.0.1:$BACKEND_FASTCGI_PORT;
        }
    }
}
CONF

fastcgi-mono-server4 --applications="/:$top/CylaTiaWebIIS/src,/WebServices:$top/FenlaRex/src" \
    --socket="tcp:127.0.0.1:$BACKEND_FASTCGI_PORT" > "$BACKEND_RUN/fastcgi.log" 2>&1 < /dev/null &
echo $! > "$BACKEND_RUN/fastcgi.pid"
for i in $(seq 300); do
    (exec 3<>"/dev/tcp/127.0.0.1/$BACKEND_FASTCGI_PORT") 2>/dev/null && break
    sleep 0.2
done
nginx -p "$BACKEND_RUN" -c "$BACKEND_RUN/nginx.conf"
echo "back end at http://127.0.0.1:$BACKEND_PORT/ (run folder $BACKEND_RUN)"
