#!/usr/bin/env bash
# Stand-in for the Oracle server: makes the local PostgreSQL cluster ready to play it (run as root).
#   oracle-pg.sh DATABASE [LOGIN PASSWORD]
# Starts the cluster when it is down, creates DATABASE when missing, applies oracle-dictionary.sql
# to it, and, when asked, creates LOGIN with PASSWORD and its own schema (or sets the password).
# The program then connects with Data Source localhost:5432/DATABASE.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
db=${1:?usage: oracle-pg.sh DATABASE [LOGIN PASSWORD]}
pg() { runuser -u postgres -- psql -X -q -v ON_ERROR_STOP=1 "$@"; }

read -r version cluster _ status _ < <(pg_lsclusters -h | head -n 1)
[ "$status" = online ] || pg_ctlcluster "$version" "$cluster" start

pg -d postgres -tA -v db="$db" <<'SQL'
SELECT format('CREATE DATABASE %I', :'db') WHERE NOT EXISTS (SELECT FROM pg_database WHERE datname = :'db') \gexec
SQL
pg -d "$db" < "$here/oracle-dictionary.sql"

if [ $# -ge 3 ]; then
  pg -d "$db" -v login="$2" -v pass="$3" <<'SQL'
SELECT format('CREATE ROLE %I LOGIN', :'login') WHERE NOT EXISTS (SELECT FROM pg_roles WHERE rolname = :'login') \gexec
SELECT format('ALTER ROLE %I PASSWORD %L', :'login', :'pass') \gexec
SELECT format('CREATE SCHEMA IF NOT EXISTS %I AUTHORIZATION %I', :'login', :'login') \gexec
SQL
fi
