#!/usr/bin/env bash
# ./run.sh test   installs what is missing, builds, starts the site on 127.0.0.1 and runs the tests
# ./run.sh start  the same set-up, then serves http://127.0.0.1:8080/PendingOrBulkStock.aspx until stopped
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD RUN=$PWD/.run PORT=8080
mkdir -p "$RUN/tmp"
export TMPDIR=$RUN/tmp MONO_IOMAP=all SITE_URL=http://127.0.0.1:$PORT/

packages="mono-devel mono-fastcgi-server4 nginx-light postgresql libjs-jquery"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $packages >/dev/null
fi

pids=() started_pg=""
cleanup() {
    for pid in "${pids[@]}"; do kill "$pid" 2>/dev/null || true; done
    if [ -n "$started_pg" ]; then pg_ctlcluster $started_pg stop || true; fi
}
trap cleanup EXIT

read -r pgver pgcluster pgstatus < <(pg_lsclusters -h | awk '{print $1, $2, $4; exit}')
if [ "$pgstatus" != online ]; then pg_ctlcluster "$pgver" "$pgcluster" start; started_pg="$pgver $pgcluster"; fi
runuser -u postgres -- psql -q -c "DROP DATABASE IF EXISTS bloodbank" -c "DROP ROLE IF EXISTS bloodbank" \
    -c "CREATE ROLE bloodbank LOGIN PASSWORD 'bloodbank'" -c "CREATE DATABASE bloodbank OWNER bloodbank"
PGPASSWORD=bloodbank psql -q -h 127.0.0.1 -U bloodbank -d bloodbank -v ON_ERROR_STOP=1 -f db/schema.sql

dotnet build src/App.vbproj -nologo -v q

cat > "$RUN/nginx.conf" <<CONF
daemon off;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
    access_log off;
    client_body_buffer_size 8m;
    client_body_temp_path $RUN/tmp;
    include /etc/nginx/mime.types;
    server {
        listen 127.0.0.1:$PORT;
        root $ROOT/src;
        location /jquery/ { alias /usr/share/javascript/jquery/; }
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:9000 >"$RUN/mono.log" 2>&1 &
pids+=($!)
nginx -c "$RUN/nginx.conf" &
pids+=($!)
for _ in $(seq 120); do
    curl -sf -o /dev/null "${SITE_URL}PendingOrBulkStock.aspx" && break
    sleep 1
done

case "${1:-}" in
    test) dotnet test tests/Tests.vbproj -nologo ;;
    start) echo "Serving ${SITE_URL}PendingOrBulkStock.aspx; Ctrl-C stops it."; wait ;;
    *) echo "usage: $0 test|start" >&2; exit 2 ;;
esac
