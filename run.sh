#!/bin/bash
# Serves http://127.0.0.1:8080/ until stopped; "./run.sh test" runs the tests instead.
set -e
cd "$(dirname "$0")"
packages="mono-devel mono-fastcgi-server4 nginx-light postgresql libjs-jquery"
dpkg -s $packages >/dev/null 2>&1 || { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $packages; }
pids=()
trap 'kill "${pids[@]}" 2>/dev/null || true' EXIT
trap exit INT TERM
cluster=$(ls /etc/postgresql)
pg_isready -qh 127.0.0.1 || { pg_ctlcluster $cluster main start; pids+=($(head -1 /var/lib/postgresql/$cluster/main/postmaster.pid)); }
su postgres -c "psql -c \"CREATE ROLE radiology LOGIN PASSWORD 'radiology'\"; createdb -O radiology radiology" 2>/dev/null || true
PGPASSWORD=radiology psql -qh 127.0.0.1 -U radiology -f db/schema.sql
dotnet build src/App.vbproj
fastcgi-mono-server4 /applications=/:"$PWD"/src/ /socket=tcp:127.0.0.1:9000 & pids+=($!)
mkdir -p .run; nginx -p .run -c "$PWD"/nginx.conf & pids+=($!)
for i in $(seq 30); do curl -sfo /dev/null http://127.0.0.1:8080/ErrorForm.aspx && break; sleep 1; done
if [ "$1" = test ]; then dotnet test tests; else wait; fi
