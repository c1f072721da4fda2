-- Schema sa: objects that let PostgreSQL accept the SQL Anywhere forms that 001 and 002 send.
-- The database's search_path is sa, quadalin, pg_catalog, public, so these come before pg_catalog.

create schema if not exists sa;
create schema if not exists quadalin;
create schema if not exists domtronic;
create schema if not exists sys;
grant usage on schema sa to public;

-- now(): SQL Anywhere's now(*) arrives as now() (rewritten by the driver stand-in); no time zone.
create function sa.now() returns timestamp(3) language sql stable
  as $$ select statement_timestamp()::timestamp(3) $$;

-- string(a, ...): concatenation that reads NULL as ''.
create function sa.string(anyelement) returns text language sql immutable
  as $$ select coalesce($1::text, '') $$;
create function sa.string(anyelement, text) returns text language sql immutable
  as $$ select coalesce($1::text, '') || coalesce($2, '') $$;
create function sa.string(anyelement, text, text) returns text language sql immutable
  as $$ select coalesce($1::text, '') || coalesce($2, '') || coalesce($3, '') $$;
create function sa.string(anyelement, text, text, text) returns text language sql immutable
  as $$ select coalesce($1::text, '') || coalesce($2, '') || coalesce($3, '') || coalesce($4, '') $$;

-- list(x): comma-separated aggregate (DISTINCT works as for every aggregate).
create function sa.list_add(text, anyelement) returns text language sql immutable
  as $$ select case when $2 is null then $1 when $1 is null then $2::text else $1 || ',' || $2::text end $$;
create aggregate sa.list(anyelement) (sfunc = sa.list_add, stype = text);

-- date arithmetic of SQL Anywhere (whole seconds and minutes, as gueltigx2F counts a start within
-- the current minute as now)
create function sa.days(timestamp, timestamp) returns integer language sql immutable
  as $$ select ($2::date - $1::date) $$;
create function sa.seconds(timestamp, timestamp) returns integer language sql immutable
  as $$ select trunc(extract(epoch from ($2 - $1)))::integer $$;
create function sa.minutes(timestamp, timestamp) returns integer language sql immutable
  as $$ select trunc(extract(epoch from ($2 - $1)) / 60)::integer $$;
create function sa.strlen(text) returns integer language sql immutable
  as $$ select length($1) $$;

-- user and database names (SQL Anywhere user names are upper case here, roles lower case)
create function sa.user_name() returns citext language sql stable
  as $$ select upper(current_user)::citext $$;
create function sa.db_name() returns text language sql stable
  as $$ select current_database()::text $$;
create function sa.db_property(text) returns text language sql stable
  as $$ select case when lower($1) = 'file' then current_database()::text else null end $$;

-- LIKE with [set] patterns, case-insensitive as in SQL Anywhere.
create function sa.like_regex(p text) returns text language plpgsql immutable as $$
declare r text := '^'; i integer := 1; c text; inset boolean := false;
begin
  while i <= length(p) loop
    c := substr(p, i, 1);
    if inset then
      if c = ']' then inset := false; r := r || ']';
      elsif c = '\' then r := r || '\\';
      else r := r || c; end if;
    elsif c = '[' then inset := true; r := r || '[';
    elsif c = '%' then r := r || '.*';
    elsif c = '_' then r := r || '.';
    elsif c ~ '[.^$*+?(){}|\\]' then r := r || '\' || c;
    else r := r || c; end if;
    i := i + 1;
  end loop;
  return r || '$';
end $$;
create function sa.sa_like(text, text) returns boolean language sql immutable
  as $$ select case when strpos($2, '[') = 0 then $1 ilike $2 else $1 ~* sa.like_regex($2) end $$;
create function sa.sa_notlike(text, text) returns boolean language sql immutable
  as $$ select not sa.sa_like($1, $2) $$;
create operator sa.~~ (leftarg = text, rightarg = text, function = sa.sa_like, negator = operator(sa.!~~));
create operator sa.!~~ (leftarg = text, rightarg = text, function = sa.sa_notlike, negator = operator(sa.~~));
create function sa.sa_like(citext, text) returns boolean language sql immutable as $$ select sa.sa_like($1::text, $2) $$;
create function sa.sa_notlike(citext, text) returns boolean language sql immutable as $$ select not sa.sa_like($1::text, $2) $$;
create operator sa.~~ (leftarg = citext, rightarg = text, function = sa.sa_like, negator = operator(sa.!~~));
create operator sa.!~~ (leftarg = citext, rightarg = text, function = sa.sa_notlike, negator = operator(sa.~~));
create function sa.sa_like(citext, citext) returns boolean language sql immutable as $$ select sa.sa_like($1::text, $2::text) $$;
create function sa.sa_notlike(citext, citext) returns boolean language sql immutable as $$ select not sa.sa_like($1::text, $2::text) $$;
create operator sa.~~ (leftarg = citext, rightarg = citext, function = sa.sa_like, negator = operator(sa.!~~));
create operator sa.!~~ (leftarg = citext, rightarg = citext, function = sa.sa_notlike, negator = operator(sa.~~));
create function sa.sa_like(integer, text) returns boolean language sql immutable as $$ select sa.sa_like($1::text, $2) $$;
create function sa.sa_notlike(integer, text) returns boolean language sql immutable as $$ select not sa.sa_like($1::text, $2) $$;
create operator sa.~~ (leftarg = integer, rightarg = text, function = sa.sa_like, negator = operator(sa.!~~));
create operator sa.!~~ (leftarg = integer, rightarg = text, function = sa.sa_notlike, negator = operator(sa.~~));

-- text compared with a number, as SQL Anywhere converts the text: RIGHT(DeviceSerienNr,2)=18
create function sa.text_eq_int(text, integer) returns boolean language sql immutable
  as $$ select case when $1 ~ '^\s*[-+]?[0-9]+\s*$' then $1::numeric = $2 else false end $$;
create function sa.int_eq_text(integer, text) returns boolean language sql immutable
  as $$ select sa.text_eq_int($2, $1) $$;
create operator sa.= (leftarg = text, rightarg = integer, function = sa.text_eq_int, commutator = operator(sa.=));
create operator sa.= (leftarg = integer, rightarg = text, function = sa.int_eq_text, commutator = operator(sa.=));
create function sa.citext_eq_int(citext, integer) returns boolean language sql immutable
  as $$ select sa.text_eq_int($1::text, $2) $$;
create function sa.int_eq_citext(integer, citext) returns boolean language sql immutable
  as $$ select sa.text_eq_int($2::text, $1) $$;
create operator sa.= (leftarg = citext, rightarg = integer, function = sa.citext_eq_int, commutator = operator(sa.=));
create operator sa.= (leftarg = integer, rightarg = citext, function = sa.int_eq_citext, commutator = operator(sa.=));

-- A NULL inserted into an autoincrement key gets the next number, as in SQL Anywhere: from the
-- sequence tg_argv[1], which an explicit key moves past.
create function sa.fill_autoinc() returns trigger language plpgsql as $$
declare v jsonb := to_jsonb(new) -> tg_argv[0];
begin
  if v = 'null'::jsonb then
    new := jsonb_populate_record(new, jsonb_build_object(tg_argv[0], nextval(tg_argv[1])));
  elsif (v #>> '{}')::bigint > coalesce(pg_sequence_last_value(tg_argv[1]::regclass), 0) then
    perform setval(tg_argv[1], (v #>> '{}')::bigint);
  end if;
  return new;
end $$;

-- User administration of USER1.vb (run by the driver stand-in in place of grant/revoke connect/DBA).
-- Owned by the superuser that loads this file; the caller must hold DBA authority (role sa_dba).
create function sa.sa_check_dba() returns void language plpgsql as $$
begin
  if not pg_has_role(session_user, 'sa_dba', 'member') then
    raise exception 'permission denied: DBA authority required' using errcode = '42501';
  end if;
end $$;
create function sa.sa_grant_connect(u text, p text) returns void language plpgsql security definer as $$
begin
  perform sa.sa_check_dba();
  if exists (select 1 from pg_roles where rolname = lower(u)) then
    execute format('alter role %I login password %L', lower(u), p);
  else
    execute format('create role %I login password %L in role sa_connect', lower(u), p);
  end if;
end $$;
create function sa.sa_revoke_connect(u text) returns void language plpgsql security definer as $$
begin
  perform sa.sa_check_dba();
  execute format('alter role %I nologin', lower(u));
end $$;
create function sa.sa_grant_dba(u text) returns void language plpgsql security definer as $$
begin
  perform sa.sa_check_dba();
  execute format('grant sa_dba to %I', lower(u));
end $$;
create function sa.sa_revoke_dba(u text) returns void language plpgsql security definer as $$
begin
  perform sa.sa_check_dba();
  execute format('revoke sa_dba from %I', lower(u));
end $$;
