#!/usr/bin/env bash
# Serves the example site (example/web) on 127.0.0.1 at the port that its web.config names (WebPort): installs what is
# missing, starts MariaDB with the example's data, builds, then starts fastcgi-mono-server4 on the next port and nginx
# in front of it, both in the background. "scripts/web.sh stop" stops them.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
site="$root/example/web"; run="$root/.data/web"
mkdir -p "$run/tmp"
for p in nginx fastcgi; do
  if [ -f "$run/$p.pid" ]; then kill "$(cat "$run/$p.pid")" 2>/dev/null || true; rm -f "$run/$p.pid"; fi
done
[ "${1:-}" = stop ] && exit 0
conn() { sed -n 's/.*connectionString="\([^"]*\)".*/\1/p' "$1" | head -1; }
if [ "$(conn "$root/example/App.config")" != "$(conn "$site/web.config")" ]; then
  echo "example/web/web.config names another database than example/App.config" >&2; exit 1
fi
port=$(sed -n 's/.*key="WebPort" value="\([0-9]*\)".*/\1/p' "$site/web.config")
"$root/scripts/install.sh" nginx-light mono-fastcgi-server4
"$root/scripts/db.sh" "$root/example/data.sql"
dotnet build "$site/ZalleviaExampleWeb.vbproj" -v q -nologo >/dev/null
for _ in $(seq 20); do ! (exec 3<>"/dev/tcp/127.0.0.1/$((port + 1))") 2>/dev/null && break; sleep 0.5; done
export MONO_DISABLE_MANAGED_COLLATION=yes  # ordinal text comparison, as in scripts/test.sh
nohup fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:$((port + 1)) >"$run/fastcgi.log" 2>&1 &
echo $! >"$run/fastcgi.pid"
cat >"$run/nginx.conf" <<EOF
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $run/tmp;
  client_body_buffer_size 1m;
  server {
    listen 127.0.0.1:$port;
    root $site;
    location / {
      fastcgi_pass 127.0.0.1:$((port + 1));
      fastcgi_buffering off;
      fastcgi_index Default.aspx;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
EOF
nginx -c "$run/nginx.conf"
for _ in $(seq 120); do curl -sf -o /dev/null "http://127.0.0.1:$port/Default.aspx" && break; sleep 1; done
echo "Serving http://127.0.0.1:$port/Default.aspx"
