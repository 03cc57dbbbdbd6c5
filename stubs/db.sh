#!/bin/bash
# Stand-in for the Oracle server: a PostgreSQL 15 cluster of its own on 127.0.0.1,
# with role/database ld1090, src/schema.sql loaded and a one-row view "dual".
# Usage: stubs/db.sh        start (or reuse) the server, recreate the database, load the schema
#        stubs/db.sh stop   stop the server
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
PGBIN=/usr/lib/postgresql/15/bin
PGDATA=${LD1090_PGDATA:-$ROOT/stubs/.pgdata}
PGPORT=${LD1090_PGPORT:-15432}
SCHEMA=$ROOT/src/schema.sql

as_pg() {
    if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi
}

if [ "$1" = stop ]; then
    as_pg "$PGBIN/pg_ctl" -D "$PGDATA" -m fast stop
    exit 0
fi

[ -f "$SCHEMA" ] || { echo "db.sh: $SCHEMA not found" >&2; exit 1; }

if [ ! -f "$PGDATA/PG_VERSION" ]; then
    mkdir -p "$PGDATA"
    [ "$(id -u)" = 0 ] && chown postgres:postgres "$PGDATA"
    chmod 700 "$PGDATA"
    as_pg "$PGBIN/initdb" -D "$PGDATA" -U postgres -A trust -E UTF8 --locale=C.UTF-8 >/dev/null
fi

if ! as_pg "$PGBIN/pg_ctl" -D "$PGDATA" status >/dev/null 2>&1; then
    as_pg "$PGBIN/pg_ctl" -D "$PGDATA" -l "$PGDATA/server.log" -w \
        -o "-h 127.0.0.1 -p $PGPORT -k $PGDATA" start >/dev/null
fi
until as_pg "$PGBIN/pg_isready" -q -h 127.0.0.1 -p "$PGPORT"; do sleep 0.5; done

PSQL=("$PGBIN/psql" -q -X -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$PGPORT")
as_pg "${PSQL[@]}" -U postgres -d postgres <<SQL
SET client_min_messages = warning;
DROP DATABASE IF EXISTS ld1090 WITH (FORCE);
DROP ROLE IF EXISTS ld1090;
CREATE ROLE ld1090 LOGIN PASSWORD 'ld1090';
CREATE DATABASE ld1090 OWNER ld1090;
SQL
PGPASSWORD=ld1090 "${PSQL[@]}" -U ld1090 -d ld1090 -c "CREATE VIEW dual AS SELECT 'X'::varchar(1) AS dummy" -f "$SCHEMA"
echo "db.sh: ld1090 ready on 127.0.0.1:$PGPORT"
