#!/usr/bin/env bash
# Stand-in for the company's database server: stands up PostgreSQL on this machine with the schema
# of src/schema.sql, exports BQ100 (the OLE DB connection string) unless it is set, then runs the command given.
# Usage: stubs/postgres.sh COMMAND [ARGS...]   Safe to run twice.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
if ! command -v pg_ctlcluster >/dev/null; then
    apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q postgresql >/dev/null
fi
[ -n "$(pg_lsclusters -h)" ] || pg_createcluster "$(ls /usr/lib/postgresql | sort -n | tail -1)" main >/dev/null
service postgresql start >/dev/null
for i in $(seq 30); do pg_isready -q -h localhost && break; sleep 1; done
as_postgres() { runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 "$@"; }
if [ -z "$(as_postgres -tAc "SELECT 1 FROM pg_roles WHERE rolname = 'bq'")" ]; then
    as_postgres -c "CREATE ROLE bq LOGIN PASSWORD 'bq'"
fi
if [ -z "$(as_postgres -tAc "SELECT 1 FROM pg_database WHERE datname = 'bq100'")" ]; then
    as_postgres -c "CREATE DATABASE bq100 OWNER bq"
    # The given queries join strings with +, as SQL Server and Access do.
    PGPASSWORD=bq psql -q -v ON_ERROR_STOP=1 -h localhost -U bq bq100 \
        -c "CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat)" -f "$root/src/schema.sql"
fi
export BQ100=${BQ100:-"Provider=SQLOLEDB;Server=localhost;Database=bq100;User Id=bq;Password=bq"}
"$@"
