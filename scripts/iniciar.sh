#!/usr/bin/env bash
# Starts the site: builds it, makes src/App_Data/samm.db afresh (src/App_Data/samm.sql, then the demo
# rows of tests/datos.sql), empties the mail pickup folder and the files folder archivos/, and serves src/ with Mono's
# fastcgi-mono-server4 behind nginx on 127.0.0.1:$PUERTO (default 8080) until Ctrl-C or SIGTERM.
# SAMM_SIN_COMPILAR=1 skips the build (the test script has built already).
set -euo pipefail
raiz=$(cd "$(dirname "$0")/.." && pwd)
src=$raiz/src
puerto=${PUERTO:-8080}

if (exec 3<> "/dev/tcp/127.0.0.1/$puerto") 2> /dev/null; then
  echo "iniciar.sh: port $puerto is in use (set PUERTO)" >&2; exit 1
fi
if [ "${SAMM_SIN_COMPILAR:-}" != 1 ]; then
  dotnet build "$src/sammcomponentes.vbproj" -nologo -v q
fi

db=$src/App_Data/samm.db
rm -f "$db" "$db-journal" "$db-wal" "$db-shm"
sqlite3 -bail "$db" < "$src/App_Data/samm.sql"
if [ -f "$raiz/tests/datos.sql" ]; then sqlite3 -bail "$db" < "$raiz/tests/datos.sql"; fi
rm -rf "$src/App_Data/correo" "$src/archivos"
mkdir -p "$src/App_Data/correo" "$src/archivos/temp"

tmp=$(mktemp -d /tmp/samm-sitio.XXXXXX)
usuario=""
if [ "$(id -u)" = 0 ]; then usuario="user root;"; fi
cat > "$tmp/nginx.conf" <<CONF
daemon off;
worker_processes 1;
$usuario
pid $tmp/nginx.pid;
error_log stderr error;
events { worker_connections 256; }
http {
  access_log off;
  client_max_body_size 10m;
  client_body_temp_path $tmp/cuerpo;
  fastcgi_temp_path $tmp/fastcgi;
  proxy_temp_path $tmp/proxy;
  uwsgi_temp_path $tmp/uwsgi;
  scgi_temp_path $tmp/scgi;
  server {
    listen 127.0.0.1:$puerto;
    server_name 127.0.0.1;
    root $src;
    location / {
      fastcgi_param QUERY_STRING \$query_string;
      fastcgi_param REQUEST_METHOD \$request_method;
      fastcgi_param CONTENT_TYPE \$content_type;
      fastcgi_param CONTENT_LENGTH \$content_length;
      fastcgi_param SCRIPT_NAME \$fastcgi_script_name;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_param REQUEST_URI \$request_uri;
      fastcgi_param DOCUMENT_ROOT \$document_root;
      fastcgi_param SERVER_PROTOCOL \$server_protocol;
      fastcgi_param GATEWAY_INTERFACE CGI/1.1;
      fastcgi_param REMOTE_ADDR \$remote_addr;
      fastcgi_param REMOTE_PORT \$remote_port;
      fastcgi_param SERVER_ADDR \$server_addr;
      fastcgi_param SERVER_PORT \$server_port;
      fastcgi_param SERVER_NAME \$host;
      fastcgi_pass unix:$tmp/mono.sock;
    }
  }
}
CONF

pids=()
parar() {
  trap - INT TERM EXIT
  for p in "${pids[@]}"; do kill -TERM "$p" 2>/dev/null || true; done
  for p in "${pids[@]}"; do wait "$p" 2>/dev/null || true; done
  rm -rf "$tmp"
}
trap 'parar; exit 130' INT
trap 'parar; exit 143' TERM
trap parar EXIT

MONO_IOMAP=all fastcgi-mono-server4 --applications="/:$src" --socket=unix --filename="$tmp/mono.sock" \
  --printlog --loglevels=Warning,Error < /dev/null &
pids+=($!)
nginx -e stderr -p "$tmp" -c "$tmp/nginx.conf" < /dev/null &
pids+=($!)

# Ready when Mono answers through nginx (502/504: not yet).
for _ in $(seq 1 60); do [ -S "$tmp/mono.sock" ] && break; sleep 0.5; done
listo=""
for _ in $(seq 1 120); do
  for p in "${pids[@]}"; do kill -0 "$p" 2>/dev/null || { echo "iniciar.sh: a server did not start" >&2; exit 1; }; done
  codigo=$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$puerto/web.config" || true)
  case $codigo in 000|502|503|504) sleep 1 ;; *) listo=1; break ;; esac
done
[ -n "$listo" ] || { echo "iniciar.sh: no answer on port $puerto" >&2; exit 1; }
doc=$(sqlite3 "$db" "select coalesce(min(id), 1) from doc_documento where active = 1" 2>/dev/null || echo 1)
echo "Site: http://127.0.0.1:$puerto/forms/doc/documento.aspx?d=$doc&pop=cambiarEstado"
echo "      http://127.0.0.1:$puerto/forms/doc/documento.aspx?d=$doc&pop=calcularInventario"
echo "Stop: Ctrl-C"

wait -n "${pids[@]}" || true
echo "iniciar.sh: a server stopped; stopping the other" >&2
exit 1
