#!/usr/bin/env bash
# bash run.sh test   installs what is missing, builds, starts the site and its stand-ins, runs the tests, stops all
# bash run.sh start  builds and serves the example site on http://127.0.0.1:8080 until Ctrl-C
set -u
top=$(cd "$(dirname "$0")" && pwd)
run=$top/.run
site=$top/example
export MONO_IOMAP=all

install() {
  command -v fastcgi-mono-server4 >/dev/null && command -v nginx >/dev/null && [ -d /usr/lib/python3/dist-packages/aiosmtpd ] && return
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete mono-fastcgi-server4 nginx-light python3-aiosmtpd
}

build() {
  for p in "$site/Example.vbproj" "$top/stubs/Whois/Whois.vbproj" "$top/stubs/SqlServer/SqlServer.vbproj"; do dotnet build "$p" -v q -nologo || exit 1; done
}

start() {
  rm -rf "$run"; mkdir -p "$run"
  cp "$site/App_Data/users.seed.txt" "$site/App_Data/users.txt"
  cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  include /etc/nginx/mime.types;
  access_log off;
  client_body_temp_path $run;
  fastcgi_temp_path $run;
  server {
    listen 127.0.0.1:8080;
    root $site;
    location / {
      index Default.aspx;
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
  dotnet "$top/stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll" "$site/App_Data/seed.sql" 1433 > "$run/sqlserver.log" 2>&1 &
  echo $! > "$run/sqlserver.pid.bg"
  dotnet "$top/stubs/Whois/bin/Debug/net10.0/Whois.dll" 8089 > "$run/whois.log" 2>&1 &
  echo $! > "$run/whois.pid.bg"
  /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$run/mail" > "$run/smtp.log" 2>&1 &
  echo $! > "$run/smtp.pid.bg"
  fastcgi-mono-server4 /applications=/:"$site"/ /socket=tcp:127.0.0.1:9000 > "$run/mono.log" 2>&1 &
  echo $! > "$run/mono.pid.bg"
  nginx -c "$run/nginx.conf" > "$run/nginx.log" 2>&1 &
  echo $! > "$run/nginx.pid.bg"
  for i in $(seq 1 120); do
    curl -s -o /dev/null -m 60 http://127.0.0.1:8080/Default.aspx && return
    sleep 1
  done
  echo "the site did not answer; see $run/*.log"; stop; exit 1
}

stop() {
  for f in "$run"/*.pid.bg; do [ -f "$f" ] && kill "$(cat "$f")" 2>/dev/null; done
  pkill -f "mono-server4.exe /applications=/:$site/" 2>/dev/null
  return 0
}

case "${1:-}" in
  test)
    install; build; start
    dotnet test "$top/tests/ALSATRO.Tests/ALSATRO.Tests.vbproj" --nologo
    rc=$?; stop; exit $rc ;;
  start)
    install; build; start
    echo "ALSATRO example site: http://127.0.0.1:8080/  (Ctrl-C stops it)"
    trap 'stop; exit 0' INT TERM; wait ;;
  *) echo "usage: bash run.sh test|start"; exit 2 ;;
esac
