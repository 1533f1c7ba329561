#!/bin/bash
# Starts Debian's PostgreSQL cluster and builds the h1246js database (role, database, schema) that the
# Oracle.DataAccess stand-in connects to. Run as root. Usage: stubs/pg-start.sh [schema.sql]
# (default: src/SQL/H1246JS.sql of this repo). The database and its schema are made only when it is missing.
set -euo pipefail

ROOT=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
SCHEMA=$(realpath -e "${1:-$ROOT/src/SQL/H1246JS.sql}") || { echo "pg-start: schema file not found: ${1:-$ROOT/src/SQL/H1246JS.sql}" >&2; exit 1; }
cd /   # the postgres user may not be allowed into the caller's directory

# The newest installed cluster named main: "version port status".
read -r VER PORT STATUS < <(pg_lsclusters -h | awk '$2 == "main" {print $1, $3, $4}' | sort -V | tail -n 1) || true
if [ -z "${VER:-}" ]; then
    VER=$(ls /usr/lib/postgresql | sort -V | tail -n 1)
    pg_createcluster "$VER" main
    read -r PORT STATUS < <(pg_lsclusters -h | awk -v v="$VER" '$1 == v && $2 == "main" {print $3, $4}')
fi
if [ "$STATUS" != "online" ]; then
    pg_ctlcluster "$VER" main start
fi
for _ in $(seq 60); do
    pg_isready -q -h localhost -p "$PORT" && break
    sleep 1
done
pg_isready -h localhost -p "$PORT"

as_postgres() { runuser -u postgres -- psql -X -q -v ON_ERROR_STOP=1 -p "$PORT" -d postgres "$@"; }
if [ "$(as_postgres -tAc "SELECT 1 FROM pg_roles WHERE rolname = 'h1246js'")" != "1" ]; then
    as_postgres -c "CREATE ROLE h1246js LOGIN PASSWORD 'h1246js'"
fi
if [ "$(as_postgres -tAc "SELECT 1 FROM pg_database WHERE datname = 'h1246js'")" != "1" ]; then
    # C collation: text compares by bytes, as Oracle does.
    as_postgres -c "CREATE DATABASE h1246js OWNER h1246js ENCODING 'UTF8' LC_COLLATE 'C' LC_CTYPE 'C' TEMPLATE template0"
    # Loaded over TCP with the program's own credentials, so the tables belong to h1246js.
    PGPASSWORD=h1246js PGCLIENTENCODING=UTF8 psql -X -q -v ON_ERROR_STOP=1 \
        -h localhost -p "$PORT" -U h1246js -d h1246js -f "$SCHEMA"
fi
echo "pg-start: PostgreSQL $VER ready: Host=localhost;Port=$PORT;Database=h1246js;Username=h1246js;Password=h1246js"
