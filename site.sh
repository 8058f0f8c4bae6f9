#!/usr/bin/env bash
# The print site here: nginx and mono-fastcgi-server4 on 127.0.0.1, with the SQL Server stand-in.
#   bash site.sh install   Debian packages and the build
#   bash site.sh start     starts the stand-in and the host, prints the address
#   bash site.sh stop      stops what start started
#   bash site.sh test      install, start, the tests, stop
set -eu
cd "$(dirname "$0")"
top=$PWD run=/tmp/print-site port=${PORT:-8080}

install() {
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq --no-install-recommends nginx mono-fastcgi-server4 mono-devel >/dev/null
  dotnet build tests -nologo -v q
  dotnet build stubs/SqlServer -nologo -v q
}

start() {
  mkdir -p $run
  MONO_IOMAP=all nohup mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe src/Web.config >$run/sql.log 2>&1 &
  echo $! >$run/sql.pid
  (cd src; MONO_IOMAP=all nohup fastcgi-mono-server4 --applications=/:. --socket=tcp:127.0.0.1:9001 >$run/fastcgi.log 2>&1 & echo $! >$run/fastcgi.pid)
  cat >$run/nginx.conf <<CONF
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$port;
    root $top/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9001;
    }
  }
}
CONF
  nginx -p $run -c $run/nginx.conf
  for i in $(seq 60); do curl -sf -o /dev/null http://127.0.0.1:$port/eroare.aspx && break; sleep 1; done
  echo "http://127.0.0.1:$port/Default.aspx"
}

stop() {
  nginx -p $run -c $run/nginx.conf -s stop 2>/dev/null || true
  for p in fastcgi sql; do [ -f $run/$p.pid ] && kill $(cat $run/$p.pid) 2>/dev/null || true; rm -f $run/$p.pid; done
  return 0
}

test() {
  install
  start
  trap stop EXIT
  mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe tests/bin/Debug/net48/Tests.dll
}

"$@"
