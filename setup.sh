#!/usr/bin/env bash
# Installs what the print needs (Mono, libgdiplus, PostgreSQL), starts PostgreSQL and creates the
# database shopaid afresh, on 127.0.0.1, with the schema and sample data of db/.
set -euo pipefail
cd "$(dirname "$0")"

missing=""
for package in mono-complete libgdiplus postgresql; do
    dpkg -s "$package" >/dev/null 2>&1 || missing="$missing $package"
done
if [ -n "$missing" ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $missing
fi

pg_lsclusters -h 15 main | grep -q online || pg_ctlcluster 15 main start

su postgres -c "psql -q -v ON_ERROR_STOP=1" <<'SQL'
DROP DATABASE IF EXISTS shopaid WITH (FORCE);
DROP ROLE IF EXISTS shopaid;
CREATE ROLE shopaid LOGIN PASSWORD 'shopaid';
CREATE DATABASE shopaid OWNER shopaid;
SQL
PGPASSWORD=shopaid psql -h 127.0.0.1 -U shopaid -d shopaid -q -v ON_ERROR_STOP=1 -f db/schema.sql -f db/sample.sql
