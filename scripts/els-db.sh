#!/usr/bin/env bash
# Installs (when missing), initialises and starts PostgreSQL 15, the stand-in for the SQL Anywhere
# server of els4, creates the databases els4 and evt4 with their roles and schemas, loads
# 001_els4/db/*.sql and writes the ODBC DSNs <server>-els4 and <server>-evt4 to /etc/odbc.ini.
# Runs again on a running server: what exists is kept (ELS_DB_RESET=1 drops and reloads both databases).
set -euo pipefail
cd "$(dirname "$0")/.."
ROOT=$PWD
DB_DIR=$ROOT/001_els4/db
PGVER=15
PORT=5432

as_root() { if [ "$(id -u)" = 0 ]; then "$@"; else sudo "$@"; fi; }
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else sudo -u postgres "$@"; fi; }

# 1. packages
if [ ! -x /usr/lib/postgresql/$PGVER/bin/postgres ] || ! command -v odbcinst >/dev/null \
   || ! odbcinst -q -d -n "PostgreSQL Unicode" >/dev/null 2>&1; then
  as_root apt-get update -q
  as_root env DEBIAN_FRONTEND=noninteractive apt-get install -y -q postgresql-$PGVER odbc-postgresql unixodbc
fi

# 2. cluster: create when missing, let local connections of the service users elsline (002),
#    quadalin and domtronic (001) in without a password (their passwords are hidden in the code
#    and empty in this copy), start when down.
if ! pg_lsclusters -h | awk '{print $1" "$2}' | grep -qx "$PGVER main"; then
  as_root pg_createcluster $PGVER main --port $PORT
fi
HBA=/etc/postgresql/$PGVER/main/pg_hba.conf
if ! grep -q '^# els4: elsline' "$HBA"; then
  as_root sed -i '0,/^[^#]/s//# els4: elsline (002 line server) logs in from this machine without a password\nlocal   els4,evt4   elsline                  trust\nhost    els4,evt4   elsline   127.0.0.1\/32  trust\n&/' "$HBA"
fi
if ! grep -q '^# els4: quadalin, domtronic' "$HBA"; then
  as_root sed -i '0,/^[^#]/s//# els4: quadalin, domtronic (001 service connections, passwords hidden in 001 and empty in this copy) log in from this machine without a password\nlocal   els4,evt4   quadalin,domtronic                  trust\nhost    els4,evt4   quadalin,domtronic   127.0.0.1\/32  trust\n&/' "$HBA"
fi
if pg_lsclusters -h | awk '$1=="'$PGVER'" && $2=="main" {print $4}' | grep -q online; then
  as_root pg_ctlcluster $PGVER main reload
else
  as_root pg_ctlcluster $PGVER main start
fi
for i in $(seq 1 30); do as_pg pg_isready -q -p $PORT && break; sleep 1; done

psql_pg() { as_pg psql -p $PORT -v ON_ERROR_STOP=1 -q -X "$@"; }

# 3. roles: owners, service users, the groups behind SQL Anywhere's CONNECT and DBA authority,
#    and the seeded operator DBA (password SQL), whose row in quadalin.Users comes with the seed.
psql_pg -d postgres <<'SQL'
set client_min_messages = warning;
do $$
declare r text;
begin
  foreach r in array array['sa_connect', 'sa_dba'] loop
    if not exists (select 1 from pg_roles where rolname = r) then execute format('create role %I nologin', r); end if;
  end loop;
  foreach r in array array['quadalin', 'domtronic', 'elsline'] loop
    if not exists (select 1 from pg_roles where rolname = r) then execute format('create role %I login', r); end if;
  end loop;
  if not exists (select 1 from pg_roles where rolname = 'dba') then
    create role dba login password 'SQL' in role sa_connect, sa_dba;
  end if;
  grant sa_dba to quadalin;
end $$;
SQL

# 4. databases
for DB in els4 evt4; do
  if [ "${ELS_DB_RESET:-0}" = 1 ]; then psql_pg -d postgres -c "drop database if exists $DB with (force)"; fi
  if [ -z "$(psql_pg -d postgres -tAc "select 1 from pg_database where datname='$DB'")" ]; then
    psql_pg -d postgres -c "create database $DB owner quadalin encoding 'UTF8' template template0"
    if ! psql_pg -1 -d $DB <<SQL
create extension citext schema public;
alter database $DB set search_path = sa, quadalin, pg_catalog, public;
alter database $DB set client_min_messages = error;
alter database $DB set datestyle = 'ISO, DMY';
\i $DB_DIR/10-sa.sql
alter schema quadalin owner to quadalin;
alter schema domtronic owner to quadalin;
alter schema sys owner to quadalin;
set role quadalin;
set search_path = sa, quadalin, pg_catalog, public;
\i $DB_DIR/20-tables.sql
\i $DB_DIR/25-keys.sql
\i $DB_DIR/30-views.sql
\i $DB_DIR/40-grants.sql
\i $DB_DIR/50-seed.sql
SQL
    then psql_pg -d postgres -c "drop database $DB"; echo "els-db: loading $DB failed" >&2; exit 1; fi
    echo "els-db: database $DB created and loaded"
  fi
done

# 5. ODBC DSNs <server>-els4 / <server>-evt4; <server> is [Settings] SQLservername of els4.ini,
#    as 001 reads it, else the code's default els4db.
INI=$ROOT/001_els4/src/els4.ini
SERVER=els4db
if [ -f "$INI" ]; then
  S=$(tr -d '\r' < "$INI" | awk -F= 'tolower($0) ~ /^\[settings\]/ {s=1; next} /^\[/ {s=0}
        s && tolower($1) ~ /^[ \t]*sqlservername[ \t]*$/ {gsub(/^[ \t]+|[ \t]+$/, "", $2); print $2; exit}')
  [ -n "$S" ] && SERVER=$S
fi
TMP=$(mktemp)
for DB in els4 evt4; do
  cat >> "$TMP" <<EOF
[$SERVER-$DB]
Description=els4 database $DB (PostgreSQL standing in for SQL Anywhere)
Driver=PostgreSQL Unicode
Servername=127.0.0.1
Port=$PORT
Database=$DB
MaxVarcharSize=8192
Protocol=7.4-2

EOF
done
for DB in els4 evt4; do as_root odbcinst -u -s -l -n "$SERVER-$DB" >/dev/null 2>&1 || true; done
as_root odbcinst -i -s -l -f "$TMP"
rm -f "$TMP"
echo "els-db: PostgreSQL $PGVER on port $PORT; DSNs $SERVER-els4 and $SERVER-evt4 in /etc/odbc.ini"
