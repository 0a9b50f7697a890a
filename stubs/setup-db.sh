#!/usr/bin/env bash
# Installs Mono and PostgreSQL where they are missing, starts PostgreSQL, makes the role and the
# databases that the connection strings name (shopaid, and shopaid_test for the tests, on localhost)
# and loads schema.sql into each.
set -euo pipefail
cd "$(dirname "$0")"
if ! dpkg -s mono-complete postgresql >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete postgresql
fi
service postgresql start
runuser -u postgres -- psql -v ON_ERROR_STOP=1 -q <<'SQL'
SELECT 'CREATE ROLE shopaid LOGIN PASSWORD ''shopaid''' WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'shopaid')\gexec
SELECT 'CREATE DATABASE ' || d || ' OWNER shopaid' FROM unnest(ARRAY['shopaid', 'shopaid_test']) d
    WHERE NOT EXISTS (SELECT 1 FROM pg_database WHERE datname = d)\gexec
SQL
for Database in shopaid shopaid_test; do
    PGPASSWORD=shopaid PGOPTIONS="-c client_min_messages=warning" psql -h localhost -U shopaid -d $Database -v ON_ERROR_STOP=1 -q -f schema.sql
done
