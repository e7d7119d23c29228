#!/usr/bin/env bash
# Start command:  bash run.sh        serves the site on http://127.0.0.1:8080/ until stopped.
# Test command:   bash run.sh test   starts the same in the background, runs dotnet test, stops.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
work=/tmp/ui-remit-web
mkdir -p "$work"

if ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null || ! command -v pg_ctlcluster >/dev/null; then
    apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-fastcgi-server4 nginx-light postgresql
fi
dotnet build "$root/src/UIRemitWeb.vbproj" -v q -nologo -clp:ErrorsOnly
dotnet build "$root/stubs/SqlServer/SqlServer.vbproj" -v q -nologo -clp:ErrorsOnly

# PostgreSQL behind the SQL Server stand-in: role, database and schema (the sample data starts afresh).
pg_ctlcluster "$(ls /etc/postgresql | sort -V | tail -n 1)" main start >/dev/null 2>&1 || true
psql_admin() { su postgres -c "psql -q -tA -c \"$1\""; }
[ "$(psql_admin "SELECT 1 FROM pg_roles WHERE rolname = 'remit'")" = 1 ] || psql_admin "CREATE ROLE remit LOGIN PASSWORD 'remit'"
[ "$(psql_admin "SELECT 1 FROM pg_database WHERE datname = 'remit'")" = 1 ] || psql_admin "CREATE DATABASE remit OWNER remit"
PGOPTIONS="-c client_min_messages=warning" PGPASSWORD=remit psql -q -h 127.0.0.1 -U remit -d remit -v ON_ERROR_STOP=1 -f "$root/src/App_Data/schema.sql" >/dev/null

pids=()
stop() {
    nginx -p "$work" -c "$work/nginx.conf" -s stop 2>/dev/null || true
    for pid in "${pids[@]}"; do kill "$pid" 2>/dev/null || true; done
}
trap stop EXIT

port=$(grep -o 'Data Source=127.0.0.1,[0-9]*' "$root/src/Web.config" | cut -d, -f2)
dotnet "$root/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" "$port" \
    "Host=127.0.0.1;Username=remit;Password=remit;Database=remit" > "$work/sqlserver.log" 2>&1 &
pids+=($!)
MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9081 > "$work/fastcgi.log" 2>&1 &
pids+=($!)
cat > "$work/nginx.conf" <<CONF
pid $work/nginx.pid;
error_log $work/nginx-error.log;
events {}
http {
    access_log off;
    client_max_body_size 20m;
    server {
        listen 127.0.0.1:8080;
        root $root/src;
        location / {
            fastcgi_pass 127.0.0.1:9081;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF
nginx -p "$work" -c "$work/nginx.conf"
for i in $(seq 60); do
    curl -s -o /dev/null http://127.0.0.1:8080/remitList.aspx && break
    sleep 2
done

site=http://127.0.0.1:8080
if [ "${1:-}" = test ]; then
    export MONO_IOMAP=all
    dotnet test "$root/tests/UIRemitWeb.Tests.vbproj" -nologo
else
    echo "Sign in:       $site/SignIn.axd"
    echo "Remit disk:    $site/FrmRemitDisk.aspx?aceYear=115&aceNo=1&rmfNo=1"
    echo "Media file:    $site/FrmMediaFile.aspx?rmfNo=1&aceYear=115&aceNo=1"
    echo "Upload:        $site/FrmMediaFileLoader.aspx?rmfNo=1"
    echo "Remit list:    $site/remitList.aspx"
    echo "Serving until stopped (Ctrl+C)."
    wait
fi
