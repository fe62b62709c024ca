#!/usr/bin/env bash
# Stand-in for the AS400: (re)creates the PostgreSQL database "obvotix" on this machine with the
# schema that ships with the library (OBVOTIXShared/Schema.sql), a county, the approved connection
# profile and a few employees (server roles) for tries and tests. Run as root; PostgreSQL must be up.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
psql() { su postgres -c "psql -v ON_ERROR_STOP=1 -q $*"; }
psql "-c 'DROP DATABASE IF EXISTS obvotix'"
for role in jsmith mjones tbrown employees; do psql "-c 'DROP ROLE IF EXISTS $role'"; done
psql "-c 'CREATE DATABASE obvotix'"
su postgres -c "psql -v ON_ERROR_STOP=1 -q -d obvotix" < "$here/../OBVOTIXShared/Schema.sql"
su postgres -c "psql -v ON_ERROR_STOP=1 -q -d obvotix" <<'SQL'
INSERT INTO system.arysft VALUES ('LAKE COUNTY');
INSERT INTO system.arysct VALUES ('TC', 'Time Clock'), ('EM', 'Employee Management');
INSERT INTO approved_config VALUES ('localhost', 5432, 'obvotix');
CREATE ROLE jsmith LOGIN PASSWORD 'clock1' IN ROLE employees;
CREATE ROLE mjones LOGIN PASSWORD 'clock2' IN ROLE employees;
CREATE ROLE tbrown LOGIN PASSWORD 'clock3' IN ROLE employees;
SQL
echo "obvotix database ready: employees JSMITH/clock1, MJONES/clock2, TBROWN/clock3; county LAKE COUNTY"
