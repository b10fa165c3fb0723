#!/usr/bin/env bash
# Starts the local PostgreSQL server (Debian's cluster) on 127.0.0.1:5432 and lets the user "hmap"
# (password "hmap") log in over TCP. The databases and schemas are created by the scripts beside this file.
set -euo pipefail
ver=$(ls /usr/lib/postgresql | sort -V | tail -1)
if ! pg_lsclusters -h | grep -q online; then
  pg_lsclusters -h | grep -q . || pg_createcluster "$ver" main >/dev/null
  pg_ctlcluster "$ver" main start
fi
psql_su() { su postgres -c "psql -v ON_ERROR_STOP=1 -qAt $*"; }
for i in $(seq 1 30); do psql_su "-c 'select 1'" >/dev/null 2>&1 && break; sleep 1; done
psql_su "-c \"DO \\\$\\\$BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname='hmap') THEN CREATE ROLE hmap LOGIN SUPERUSER PASSWORD 'hmap'; END IF; END\\\$\\\$\""
# Traffic-sign database (modules HMapVerkDB/HMapVerkDB2): database hmap_verkehr with the schema db/verkehr.sql.
here=$(cd "$(dirname "$0")" && pwd)
if [ -z "$(psql_su "-c \"SELECT 1 FROM pg_database WHERE datname='hmap_verkehr'\"")" ]; then
  psql_su "-c 'CREATE DATABASE hmap_verkehr OWNER hmap'"
fi
PGPASSWORD=hmap psql -h 127.0.0.1 -U hmap -d hmap_verkehr -v ON_ERROR_STOP=1 -q -f "$here/verkehr.sql" >/dev/null
# VALIS database (stands for the Oracle SID "valis" through the Oracle.DataAccess stand-in): the Oracle
# compatibility objects (stubs/Oracle/oracle_compat.sql), then the VALIS schema db/valis.sql.
here=$(cd "$(dirname "$0")" && pwd)
if [ -z "$(psql_su "-c \"SELECT 1 FROM pg_database WHERE datname='valis'\"")" ]; then
  psql_su "-c 'CREATE DATABASE valis OWNER hmap'"
fi
PGPASSWORD=hmap PGOPTIONS="-c client_min_messages=warning" psql -h 127.0.0.1 -U hmap -d valis -v ON_ERROR_STOP=1 -q -f "$here/../stubs/Oracle/oracle_compat.sql" >/dev/null
PGPASSWORD=hmap PGOPTIONS="-c client_min_messages=warning" psql -h 127.0.0.1 -U hmap -d valis -v ON_ERROR_STOP=1 -q -f "$here/valis.sql" >/dev/null
echo "PostgreSQL running on 127.0.0.1:5432 (user hmap)"
