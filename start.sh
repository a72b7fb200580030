#!/usr/bin/env bash
# Builds and starts the web service here: the SQL Server stand-in (stubs/SqlServer) on a database
# made from db/*.sql, and src/ served by fastcgi-mono-server4 behind nginx on 127.0.0.1.
# Settings (environment): WEB_PORT (8080), FCGI_PORT (9000), SMTP_PORT (25),
# DB_FILE (.run/traccs.db; a new file is built from db/*.sql). The SQL port is the one in the
# conStr of src/Web.config. Ctrl+C (or SIGTERM) stops everything.
set -euo pipefail
ROOT="$(cd "$(dirname "$0")" && pwd)"
RUN="$ROOT/.run"
WEB_PORT="${WEB_PORT:-8080}"
FCGI_PORT="${FCGI_PORT:-9000}"
SMTP_PORT="${SMTP_PORT:-25}"
DB_FILE="${DB_FILE:-$RUN/traccs.db}"
SQL_PORT="$(grep -o 'Data Source=[^;]*' "$ROOT/src/Web.config" | grep -o '[0-9]*$')"
mkdir -p "$RUN"
export MONO_IOMAP=all

dotnet build "$ROOT/src" -nologo -v q
dotnet build "$ROOT/stubs/SqlServer" -nologo -v q -o "$RUN/sqlserver"

PIDS=()
stop() { trap - INT TERM EXIT; kill "${PIDS[@]}" ${SMTP_PID:-} 2>/dev/null || true; wait 2>/dev/null || true; }
trap stop INT TERM EXIT

dotnet "$RUN/sqlserver/SqlServer.dll" "$DB_FILE" "$SQL_PORT" "$ROOT/db/schema.sql" "$ROOT/db/procedures.sql" > "$RUN/sqlserver.log" 2>&1 &
PIDS+=($!)
for _ in $(seq 1 120); do grep -q listening "$RUN/sqlserver.log" && break; kill -0 "${PIDS[0]}" || { cat "$RUN/sqlserver.log"; exit 1; }; sleep 0.5; done

python3 -m aiosmtpd -n -l "127.0.0.1:$SMTP_PORT" > "$RUN/smtp.log" 2>&1 &
SMTP_PID=$!

fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:"$FCGI_PORT" > "$RUN/fastcgi.log" 2>&1 &
PIDS+=($!)

cat > "$RUN/nginx.conf" <<CONF
daemon off;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events { worker_connections 64; }
http {
    access_log off;
    client_body_temp_path $RUN/nginx-body;
    fastcgi_temp_path $RUN/nginx-fastcgi;
    client_max_body_size 50m;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $ROOT/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
        }
    }
}
CONF
nginx -c "$RUN/nginx.conf" &
PIDS+=($!)

echo "TRACCS web service: http://127.0.0.1:$WEB_PORT/TimeSheet.asmx (start page http://127.0.0.1:$WEB_PORT/index.aspx)"
wait -n "${PIDS[@]}"
