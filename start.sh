#!/usr/bin/env bash
# Starts everything the service needs on this machine: MariaDB with the schema of db/, the SQL
# Server stand-in of stubs/ on 127.0.0.1:1433, and the site of src/ under fastcgi-mono-server4
# behind nginx on 127.0.0.1:8080. Run it again to restart.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
service mariadb start >/dev/null
for f in db/*.sql; do mysql < "$f"; done
dotnet build -nologo -v q stubs/SqlServerStandIn.vbproj
dotnet build -nologo -v q src/easmobileWS.vbproj
[ -f /tmp/easmobileWS-nginx.pid ] && nginx -p "$PWD/" -c host/nginx.conf -s stop 2>/dev/null || true
pkill -f 'SqlServerStandIn.dll|fastcgi-mono-server4' || true
for i in $(seq 50); do
  pgrep -f 'SqlServerStandIn.dll|fastcgi-mono-server4' >/dev/null || [ -f /tmp/easmobileWS-nginx.pid ] || break
  sleep 0.2
done
nohup dotnet stubs/bin/Debug/net10.0/SqlServerStandIn.dll > /tmp/easmobileWS-standin.log 2>&1 &
nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 > /tmp/easmobileWS-fastcgi.log 2>&1 &
nginx -p "$PWD/" -c host/nginx.conf
for i in $(seq 60); do
  curl -sf -o /dev/null -d "companycode=&hardware=" http://127.0.0.1:8080/JWebService.asmx/JVerification && exit 0
  sleep 1
done
echo "the service did not answer on 127.0.0.1:8080" >&2
exit 1
