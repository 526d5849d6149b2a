#!/usr/bin/env bash
# Starts a throwaway local PostgreSQL 15 (Debian's server, run as the postgres user, listening on
# 127.0.0.1 only), loads src/schema.sql and db/sample.sql afresh, points FENNOREN_CONNECTION_STRING
# at it, runs the command it is given, then stops the server and removes its files.
# Usage: db/with-postgres.sh COMMAND [ARG...]
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
bin=/usr/lib/postgresql/15/bin
port=54329
data=$(mktemp -d)
as=()
if [ "$(id -u)" = 0 ]; then chown postgres "$data"; as=(runuser -u postgres --); fi
pg() { (cd "$data" && "${as[@]}" "$@"); }
trap 'pg "$bin/pg_ctl" -D "$data/pg" -m fast stop >/dev/null 2>&1 || true; rm -rf "$data"' EXIT
pg "$bin/initdb" -D "$data/pg" -U postgres --auth=trust >/dev/null
pg "$bin/pg_ctl" -D "$data/pg" -l "$data/log" -w -o "-c listen_addresses=127.0.0.1 -p $port -k $data" start >/dev/null
psql -q -h 127.0.0.1 -p $port -U postgres -v ON_ERROR_STOP=1 -f "$root/src/schema.sql" -f "$root/db/sample.sql" >/dev/null
export FENNOREN_CONNECTION_STRING="Host=127.0.0.1;Port=$port;Username=postgres;Database=postgres"
"$@"
