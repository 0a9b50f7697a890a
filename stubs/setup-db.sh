#!/usr/bin/env bash
# Installs Mono and PostgreSQL where they are missing, starts PostgreSQL, makes the role and the
# database that the connection strings name (shopaid on localhost) and loads schema.sql.
set -euo pipefail
cd "$(dirname "$0")"
if ! dpkg -s mono-complete postgresql >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete postgresql
fi
service postgresql start
runuser -u postgres -- psql -v ON_ERROR_STOP=1 -q <<'SQL'
SELECT 'CREATE ROLE shopaid LOGIN PASSWORD ''shopaid''' WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'shopaid')\gexec
SELECT 'CREATE DATABASE shopaid OWNER shopaid' WHERE NOT EXISTS (SELECT 1 FROM pg_database WHERE datname = 'shopaid')\gexec
SQL
PGPASSWORD=shopaid psql -h localhost -U shopaid -d shopaid -v ON_ERROR_STOP=1 -q -f schema.sql
