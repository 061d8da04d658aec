#!/usr/bin/env bash
# Builds and starts the Agent Mapping page: PostgreSQL, fastcgi-mono-server4 and nginx on 127.0.0.1.
#   ./run.sh        starts them, prints the address and ends them all on Ctrl+C
#   ./run.sh test   starts them on a new, empty database, runs the tests and ends them all
# Settings, from the environment: WEB_PORT (8080), FCGI_PORT (9000) and PGDATA, the database's folder
# (/var/lib/postgresql/crm-agents). The database's port and name are those of the connection string
# "CRM" in src/web.config.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
WEB_PORT=${WEB_PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
conn=$(sed -n 's/.*name="CRM" connectionString="\([^"]*\)".*/\1/p' "$root/src/web.config")
DB_PORT=$(sed -n 's/.*Port=\([0-9]*\).*/\1/p' <<< "$conn")
DB_NAME=$(sed -n 's/.*Database=\([^;]*\).*/\1/p' <<< "$conn")
run=$(mktemp -d)
chmod 755 "$run"
[ "${1:-}" = test ] && PGDATA=$run/pgdata || PGDATA=${PGDATA:-/var/lib/postgresql/crm-agents}
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
pids=()

stop() {
    kill "${pids[@]}" 2>/dev/null || true
    wait "${pids[@]}" 2>/dev/null || true
    runuser -u postgres -- "$pgbin/pg_ctl" -D "$PGDATA" -m fast stop >/dev/null 2>&1 || true
    rm -rf "$run"
}
trap stop EXIT
trap 'exit 130' INT TERM

dotnet build "$root/src/App.vbproj" -nologo -v q

mkdir -p "$PGDATA"
chown postgres "$PGDATA"
[ -f "$PGDATA/PG_VERSION" ] || runuser -u postgres -- "$pgbin/initdb" -D "$PGDATA" -U postgres --auth=trust >/dev/null
runuser -u postgres -- "$pgbin/pg_ctl" -D "$PGDATA" -l "$PGDATA/server.log" -w \
    -o "-p $DB_PORT -c listen_addresses=127.0.0.1 -c unix_socket_directories=''" start >/dev/null
sql() { PGOPTIONS='-c client_min_messages=warning' psql -h 127.0.0.1 -p "$DB_PORT" -U postgres -v ON_ERROR_STOP=1 -qAt "$@"; }
[ -n "$(sql -d postgres -c "SELECT 1 FROM pg_database WHERE datname = '$DB_NAME'")" ] || sql -d postgres -c "CREATE DATABASE $DB_NAME"
sql -d "$DB_NAME" -f "$root/src/App_Data/schema.sql"

fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:"$FCGI_PORT" >"$run/mono.log" 2>&1 &
pids+=($!)
mkdir -p "$run/nginx"
cat > "$run/nginx.conf" <<CONF
daemon off;
user root;
pid $run/nginx.pid;
error_log $run/nginx/error.log;
events {}
http {
    include /etc/nginx/mime.types;
    access_log off;
    client_body_temp_path $run/nginx/body;
    fastcgi_temp_path $run/nginx/fastcgi;
    proxy_temp_path $run/nginx/proxy;
    uwsgi_temp_path $run/nginx/uwsgi;
    scgi_temp_path $run/nginx/scgi;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $root/src;
        location /javascript/ { alias /usr/share/javascript/; }
        location / {
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
nginx -c "$run/nginx.conf" &
pids+=($!)

url=http://127.0.0.1:$WEB_PORT
for _ in $(seq 120); do
    curl -s -o /dev/null "$url/SignIn.axd" && break
    sleep 1
done

if [ "${1:-}" = test ]; then
    CRM_URL=$url CRM_DB="$conn" CRM_SITE="$root/src" dotnet test "$root/tests/Tests.vbproj" -nologo
else
    echo "Agent Mapping: $url/CRM/CRMAgents.aspx (sign in at $url/SignIn.axd); Ctrl+C ends it"
    wait
fi
