#!/bin/bash
# Stand-in for the SDE geodatabase server: a private PostgreSQL cluster with PostGIS, listening on
# localhost port 5151 (the code's Instance), database sde, trust authentication, loaded anew from
# sde.sql at each start.
set -e
here=$(cd "$(dirname "$0")" && pwd)
data=/tmp/gnis-sde
bin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
as_postgres() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

if [ -f "$data/PG_VERSION" ]; then as_postgres "$bin/pg_ctl" -D "$data" -m fast stop >/dev/null 2>&1 || true; fi
rm -rf "$data" && mkdir -p "$data"
if [ "$(id -u)" = 0 ]; then chown postgres "$data"; fi
as_postgres "$bin/initdb" -D "$data" -A trust -U postgres >/dev/null
as_postgres "$bin/pg_ctl" -D "$data" -l "$data/server.log" -w \
    -o "-p 5151 -c listen_addresses=localhost -k $data" start >/dev/null
psql -q -h localhost -p 5151 -U postgres -c "CREATE DATABASE sde"
psql -q -h localhost -p 5151 -U postgres -d sde -v ON_ERROR_STOP=1 -f "$here/sde.sql"
