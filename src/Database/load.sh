#!/usr/bin/env bash
# Starts PostgreSQL where it is down, creates the role and database bpams where missing, and loads
# this folder into a fresh database ($BPAMS_DB, default bpams): Schema.sql, then Tables/, Functions/ and Views/ in name order.
set -euo pipefail
db=${BPAMS_DB:-bpams}
here=$(cd "$(dirname "$0")" && pwd)
if ! pg_lsclusters -h | awk '{print $4}' | grep -q online; then
  read -r ver name _ < <(pg_lsclusters -h | head -n 1)
  pg_ctlcluster "$ver" "$name" start
fi
for i in $(seq 1 30); do pg_isready -q -h 127.0.0.1 && break; sleep 1; done
as_pg() { runuser -u postgres -- psql -v ON_ERROR_STOP=1 -qAt "$@"; }
[ "$(as_pg -c "SELECT 1 FROM pg_roles WHERE rolname = 'bpams'")" = 1 ] ||
  as_pg -c "CREATE ROLE bpams LOGIN PASSWORD 'bpams'"
as_pg -c "DROP DATABASE IF EXISTS $db WITH (FORCE)"
as_pg -c "CREATE DATABASE $db OWNER bpams"
shopt -s nullglob
cat "$here/Schema.sql" "$here"/Tables/*.sql "$here"/Functions/*.sql "$here"/Views/*.sql |
  PGPASSWORD=bpams psql -v ON_ERROR_STOP=1 -q -1 -h 127.0.0.1 -U bpams -d "$db" -f - > /dev/null
