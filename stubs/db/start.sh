#!/usr/bin/env bash
# Starts the stand-in database: a private PostgreSQL 15 cluster listening on 127.0.0.1 only, port
# $EDGE_DB_PORT (default 54329), files and socket in /tmp/edge-db-PORT; then (re)creates database
# "edge" from schema.sql. Needs the Debian package postgresql; as root the cluster runs as postgres.
set -euo pipefail
port=${EDGE_DB_PORT:-54329}
dir=/tmp/edge-db-$port
bin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
as() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
mkdir -p "$dir"; [ "$(id -u)" != 0 ] || chown postgres "$dir"
[ -f "$dir/data/PG_VERSION" ] || as "$bin/initdb" -A trust -U postgres -D "$dir/data" >/dev/null
as "$bin/pg_ctl" -D "$dir/data" status >/dev/null 2>&1 ||
  as "$bin/pg_ctl" -D "$dir/data" -l "$dir/log" -w -o "-p $port -k $dir -c listen_addresses=127.0.0.1" start >/dev/null
export PGOPTIONS="-c client_min_messages=warning"
psql=("$bin/psql" -q -X -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$port" -U postgres)
"${psql[@]}" -d postgres -c "DROP DATABASE IF EXISTS edge WITH (FORCE)" -c "CREATE DATABASE edge"
"${psql[@]}" -d edge -f "$(dirname "$0")/schema.sql"
# The host database's authorisation function, in the schema that the handler's facility SQL names
# (003_Forms/src/EDGE_Handler.DataHandlerRegistration.vb): auth(user, level, facility, -1) is the level asked for when the
# user's level on the facility in st_user_facility reaches it, else 0 (the fourth argument is unused).
schema=$(sed -n 's/.* from dt_facility where \([A-Za-z_]*\)\.auth(.*/\1/p' "$(dirname "$0")/../../003_Forms/src/EDGE_Handler.DataHandlerRegistration.vb" | head -1)
"${psql[@]}" -d edge -v s="$schema" <<'SQL'
CREATE TABLE st_user_facility (user_id int, facility_id int, auth_level int);
CREATE SCHEMA :"s";
CREATE FUNCTION :"s".auth(user_id int, auth_level int, facility_id int, object_id int) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN EXISTS (SELECT 1 FROM st_user_facility r WHERE r.user_id = $1 AND r.facility_id = $3 AND r.auth_level >= $2) THEN $2 ELSE 0 END $$;
SQL
echo "stand-in database on 127.0.0.1:$port (database edge)"
