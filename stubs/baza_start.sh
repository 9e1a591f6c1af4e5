#!/usr/bin/env bash
# Starts the STAND-IN sales database: Debian's PostgreSQL cluster on this machine, role and
# database "fiskal" (password "fiskal"), then loads stubs/cdn.sql (which resets its data).
set -e
cd "$(dirname "$0")"
wersja=$(pg_lsclusters -h | awk 'NR==1 {print $1}')
[ -n "$wersja" ] || { wersja=$(ls /usr/lib/postgresql | sort -n | tail -1); pg_createcluster "$wersja" main; }
pg_ctlcluster "$wersja" main start >/dev/null 2>&1 || pg_ctlcluster "$wersja" main status >/dev/null
jako_postgres() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else sudo -u postgres "$@"; fi; }
jako_postgres psql -qtAc "select 1 from pg_roles where rolname = 'fiskal'" | grep -q 1 ||
    jako_postgres psql -qc "create role fiskal login password 'fiskal'"
jako_postgres psql -qtAc "select 1 from pg_database where datname = 'fiskal'" | grep -q 1 ||
    jako_postgres psql -qc "create database fiskal owner fiskal"
PGPASSWORD=fiskal PGOPTIONS="-c client_min_messages=warning" psql -q -h localhost -U fiskal -d fiskal -v ON_ERROR_STOP=1 -f cdn.sql
