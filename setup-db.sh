#!/bin/bash
# Installs PostgreSQL when it is missing, starts it, and creates the database fennoren with the
# schema and the example data, owned by the user who runs this (root, as apt-get needs).
set -e
cd "$(dirname "$0")"
command -v pg_ctlcluster >/dev/null || { apt-get update && apt-get install -y postgresql; }
service postgresql start
runuser -u postgres -- psql -q -c "SET client_min_messages = warning" -c "DROP DATABASE IF EXISTS fennoren" \
    -c "DO \$\$ BEGIN CREATE ROLE \"$(id -un)\" LOGIN; EXCEPTION WHEN duplicate_object THEN END \$\$" \
    -c "CREATE DATABASE fennoren OWNER \"$(id -un)\""
psql -q -v ON_ERROR_STOP=1 -d fennoren -f src/Schema.sql -f example/Data.sql
