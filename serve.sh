#!/bin/bash
# Serves a site folder on 127.0.0.1:PORT: fastcgi-mono-server4 behind nginx, in the foreground
# until stopped. Usage: serve.sh SITE_DIR PORT RUN_DIR
set -e
site=$(cd "$1" && pwd); port=$2; run=$3
mkdir -p "$run"; run=$(cd "$run" && pwd)
export MONO_IOMAP=all
fcgi=$((port + 1000))
cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/error.log;
events { }
http {
    access_log off;
    client_body_temp_path $run/body; fastcgi_temp_path $run/fastcgi;
    proxy_temp_path $run/proxy; uwsgi_temp_path $run/uwsgi; scgi_temp_path $run/scgi;
    client_max_body_size 100m;
    server {
        listen 127.0.0.1:$port;
        root $site;
        charset utf-8;
        location / {
            index Default.aspx;
            fastcgi_index Default.aspx;
            fastcgi_pass 127.0.0.1:$fcgi;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:$fcgi > "$run/fastcgi.log" 2>&1 &
pids="$!"
# The licence-service stand-in listens where the site's web.config points the service.
python3 "$(dirname "$0")/stubs/licence.py" "$site/web.config" > "$run/licence.log" 2>&1 &
pids="$pids $!"
nginx -p "$run" -c "$run/nginx.conf" < /dev/null > /dev/null 2>&1 &
pids="$pids $!"
trap "kill $pids 2>/dev/null; wait" EXIT
trap "exit 0" INT TERM
echo "Serving $site on http://127.0.0.1:$port/"
wait
