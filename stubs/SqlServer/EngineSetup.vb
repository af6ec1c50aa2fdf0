' Part of a stand-in for Microsoft SQL Server (not the real product): the PostgreSQL objects created in
' every database the stand-in serves (schemas, citext, T-SQL helper functions and operators, catalog views).
Option Strict On
Option Explicit On

''' <summary>
''' In the catalog views of this stub, sysobjects and sys.objects give every object uid 1 and
''' schema_id 1, whichever schema holds it. Tables, views and databases all report the current time
''' as their creation date. Every database shows as ONLINE, and every server principal shows
''' is_disabled 0 with master as its default database. SQL Server reports each object's actual
''' schema, owner, creation date, state and settings.
''' </summary>
Friend Module EngineSetup
    Public Const SetupVersion As String = "tsql-setup-7"

    ''' <summary>
    ''' STR here pads with lpad, which cuts a result that is too long down to the given length,
    ''' whereas SQL Server returns asterisks when the number does not fit. OBJECT_ID drops the
    ''' database part of a three-part name rather than looking in that database, and it gives a
    ''' stored procedure a hash of its schema and name as its id rather than a stored object id.
    ''' </summary>
    Public ReadOnly SetupSql As String = "
CREATE EXTENSION IF NOT EXISTS citext;
CREATE SCHEMA IF NOT EXISTS dsdba; CREATE SCHEMA IF NOT EXISTS pcsdba; CREATE SCHEMA IF NOT EXISTS sqsdba;
CREATE SCHEMA IF NOT EXISTS ssdba; CREATE SCHEMA IF NOT EXISTS dbo; CREATE SCHEMA IF NOT EXISTS tsql;
CREATE TABLE IF NOT EXISTS tsql.columns (schema_name text NOT NULL, table_name text NOT NULL, col_lower text NOT NULL,
  column_name text NOT NULL, decl_type text NOT NULL, max_length int, prec int, scale int, table_decl text,
  PRIMARY KEY (schema_name, table_name, col_lower));
CREATE TABLE IF NOT EXISTS tsql.procs (schema_name text NOT NULL, proc_name text NOT NULL, definition text NOT NULL,
  create_date timestamp NOT NULL DEFAULT LOCALTIMESTAMP, PRIMARY KEY (schema_name, proc_name));
CREATE TABLE IF NOT EXISTS tsql.principals (name citext PRIMARY KEY, kind char(1) NOT NULL, login_name citext,
  create_date timestamp NOT NULL DEFAULT LOCALTIMESTAMP);
CREATE TABLE IF NOT EXISTS tsql.role_members (role_name citext NOT NULL, member_name citext NOT NULL,
  PRIMARY KEY (role_name, member_name));

DO $$ BEGIN CREATE CAST (integer AS citext) WITH INOUT AS IMPLICIT; EXCEPTION WHEN duplicate_object THEN NULL; END $$;
DO $$ BEGIN CREATE CAST (smallint AS citext) WITH INOUT AS IMPLICIT; EXCEPTION WHEN duplicate_object THEN NULL; END $$;
DO $$ BEGIN CREATE CAST (bigint AS citext) WITH INOUT AS IMPLICIT; EXCEPTION WHEN duplicate_object THEN NULL; END $$;
DO $$ BEGIN CREATE CAST (numeric AS citext) WITH INOUT AS IMPLICIT; EXCEPTION WHEN duplicate_object THEN NULL; END $$;
DO $$ BEGIN CREATE CAST (citext AS timestamp) WITH INOUT AS IMPLICIT; EXCEPTION WHEN duplicate_object THEN NULL; END $$;

CREATE OR REPLACE FUNCTION tsql.cat(text, text) RETURNS text LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT $1 || $2 $$;
CREATE OR REPLACE FUNCTION tsql.catci(citext, citext) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT ($1::text || $2::text)::citext $$;
CREATE OR REPLACE FUNCTION tsql.ts_addn(timestamp, numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT $1 + $2 * interval '1 day' $$;
CREATE OR REPLACE FUNCTION tsql.ts_subn(timestamp, numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT $1 - $2 * interval '1 day' $$;
DO $$ BEGIN
  CREATE OPERATOR public.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = tsql.cat);
  CREATE OPERATOR public.+ (LEFTARG = citext, RIGHTARG = citext, FUNCTION = tsql.catci);
  CREATE OPERATOR public.+ (LEFTARG = timestamp, RIGHTARG = numeric, FUNCTION = tsql.ts_addn);
  CREATE OPERATOR public.- (LEFTARG = timestamp, RIGHTARG = numeric, FUNCTION = tsql.ts_subn);
EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL; END $$;

CREATE OR REPLACE FUNCTION public.round(double precision, integer) RETURNS double precision LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT round($1::numeric, $2)::double precision $$;
CREATE OR REPLACE FUNCTION tsql.round(numeric, integer, integer) RETURNS numeric LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT CASE WHEN $3 <> 0 THEN trunc($1, $2) ELSE round($1, $2) END $$;

CREATE OR REPLACE FUNCTION tsql.len(text) RETURNS integer LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT length(rtrim($1, ' ')) $$;
CREATE OR REPLACE FUNCTION tsql.len(numeric) RETURNS integer LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT length($1::text) $$;
CREATE OR REPLACE FUNCTION tsql.charindex(text, text, integer DEFAULT 1) RETURNS integer LANGUAGE sql IMMUTABLE STRICT AS $$
  SELECT CASE WHEN $1 = '' THEN 0 ELSE COALESCE(NULLIF(strpos(lower(substr($2, greatest($3, 1))), lower($1)), 0) + greatest($3, 1) - 1, 0) END $$;
CREATE OR REPLACE FUNCTION tsql.stuff(text, integer, integer, text) RETURNS citext LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN $1 IS NULL OR $2 IS NULL OR $3 IS NULL OR $2 < 1 OR $2 > length($1) + 1 THEN NULL
  ELSE (substr($1, 1, $2 - 1) || COALESCE($4, '') || substr($1, $2 + $3))::citext END $$;
CREATE OR REPLACE FUNCTION tsql.substring(text, integer, integer) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT substring($1, $2, $3)::citext $$;
CREATE OR REPLACE FUNCTION tsql.left(text, integer) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT left($1, greatest($2, 0))::citext $$;
CREATE OR REPLACE FUNCTION tsql.right(text, integer) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT right($1, greatest($2, 0))::citext $$;
CREATE OR REPLACE FUNCTION tsql.ltrim(text) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT ltrim($1, ' ')::citext $$;
CREATE OR REPLACE FUNCTION tsql.rtrim(text) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT rtrim($1, ' ')::citext $$;
CREATE OR REPLACE FUNCTION tsql.upper(text) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT upper($1)::citext $$;
CREATE OR REPLACE FUNCTION tsql.lower(text) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$ SELECT lower($1)::citext $$;
CREATE OR REPLACE FUNCTION tsql.replace(text, text, text) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$
  SELECT CASE WHEN $2 = '' THEN $1 ELSE regexp_replace($1, regexp_replace($2, '([.^$*+?(){}\[\]|\\])', '\\\1', 'g'), replace($3, '\', '\\'), 'gi') END::citext $$;
CREATE OR REPLACE FUNCTION tsql.isnumeric(text) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN $1 ~ '^\s*[-+$]?\s*([0-9]+(\.[0-9]*)?|\.[0-9]+)([eEdD][-+]?[0-9]+)?\s*$' AND $1 !~ '^\s*[-+$]?\s*$' THEN 1 ELSE 0 END $$;
CREATE OR REPLACE FUNCTION tsql.isnumeric(numeric) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN $1 IS NULL THEN 0 ELSE 1 END $$;
CREATE OR REPLACE FUNCTION tsql.isdate(text) RETURNS integer LANGUAGE plpgsql STABLE AS $$
  BEGIN PERFORM $1::timestamp; RETURN CASE WHEN $1 IS NULL THEN 0 ELSE 1 END; EXCEPTION WHEN others THEN RETURN 0; END $$;
CREATE OR REPLACE FUNCTION tsql.str(double precision, integer DEFAULT 10, integer DEFAULT 0) RETURNS citext LANGUAGE sql IMMUTABLE STRICT AS $$
  SELECT lpad(round($1::numeric, $3)::text, $2)::citext $$;
CREATE OR REPLACE FUNCTION tsql.patindex(text, text) RETURNS integer LANGUAGE sql IMMUTABLE STRICT AS $$
  SELECT COALESCE((SELECT length(m[1]) + 1 FROM regexp_match($2, '^(.*?)' || $1) m), 0) $$;

CREATE OR REPLACE FUNCTION tsql.fmt(timestamp, integer) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT (CASE $2
    WHEN 1 THEN to_char($1, 'MM/DD/YY') WHEN 101 THEN to_char($1, 'MM/DD/YYYY')
    WHEN 2 THEN to_char($1, 'YY.MM.DD') WHEN 102 THEN to_char($1, 'YYYY.MM.DD')
    WHEN 3 THEN to_char($1, 'DD/MM/YY') WHEN 103 THEN to_char($1, 'DD/MM/YYYY')
    WHEN 4 THEN to_char($1, 'DD.MM.YY') WHEN 104 THEN to_char($1, 'DD.MM.YYYY')
    WHEN 5 THEN to_char($1, 'DD-MM-YY') WHEN 105 THEN to_char($1, 'DD-MM-YYYY')
    WHEN 6 THEN to_char($1, 'DD Mon YY') WHEN 106 THEN to_char($1, 'DD Mon YYYY')
    WHEN 7 THEN to_char($1, 'Mon DD, YY') WHEN 107 THEN to_char($1, 'Mon DD, YYYY')
    WHEN 8 THEN to_char($1, 'HH24:MI:SS') WHEN 108 THEN to_char($1, 'HH24:MI:SS')
    WHEN 10 THEN to_char($1, 'MM-DD-YY') WHEN 110 THEN to_char($1, 'MM-DD-YYYY')
    WHEN 11 THEN to_char($1, 'YY/MM/DD') WHEN 111 THEN to_char($1, 'YYYY/MM/DD')
    WHEN 12 THEN to_char($1, 'YYMMDD') WHEN 112 THEN to_char($1, 'YYYYMMDD')
    WHEN 13 THEN to_char($1, 'DD Mon YYYY HH24:MI:SS:MS') WHEN 113 THEN to_char($1, 'DD Mon YYYY HH24:MI:SS:MS')
    WHEN 14 THEN to_char($1, 'HH24:MI:SS:MS') WHEN 114 THEN to_char($1, 'HH24:MI:SS:MS')
    WHEN 20 THEN to_char($1, 'YYYY-MM-DD HH24:MI:SS') WHEN 120 THEN to_char($1, 'YYYY-MM-DD HH24:MI:SS')
    WHEN 21 THEN to_char($1, 'YYYY-MM-DD HH24:MI:SS.MS') WHEN 121 THEN to_char($1, 'YYYY-MM-DD HH24:MI:SS.MS')
    WHEN 23 THEN to_char($1, 'YYYY-MM-DD') WHEN 126 THEN to_char($1, 'YYYY-MM-DD""T""HH24:MI:SS.MS')
    ELSE to_char($1, 'Mon ') || lpad(extract(day FROM $1)::int::text, 2) || to_char($1, ' YYYY ') || lpad(to_char($1, 'FMHH12:MI'), 5) || to_char($1, 'AM')
  END)::citext $$;
CREATE OR REPLACE FUNCTION tsql.fmt(numeric, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS $$ SELECT $1::text::citext $$;
CREATE OR REPLACE FUNCTION tsql.fmt(double precision, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN $1 IS NULL THEN NULL WHEN $1 = 0 THEN '0'
    ELSE (SELECT CASE WHEN position('.' IN s) > 0 THEN rtrim(rtrim(s, '0'), '.') ELSE s END
          FROM (SELECT round($1::numeric, greatest(0, 6 - (floor(log(abs($1::numeric))) + 1))::int)::text AS s) q) END::citext $$;
CREATE OR REPLACE FUNCTION tsql.fmt(text, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS $$ SELECT $1::citext $$;
CREATE OR REPLACE FUNCTION tsql.fmt(uuid, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS $$ SELECT upper($1::text)::citext $$;
CREATE OR REPLACE FUNCTION tsql.fmt(boolean, integer) RETURNS citext LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN $1 THEN '1' WHEN NOT $1 THEN '0' END::citext $$;

CREATE OR REPLACE FUNCTION tsql.to_datetime(text, integer) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN $1 IS NULL THEN NULL WHEN btrim($1) = '' THEN timestamp '1900-01-01'
    WHEN $2 IN (1, 101, 10, 110) THEN to_timestamp($1, 'MM/DD/YYYY HH24:MI:SS')::timestamp
    WHEN $2 IN (12, 112) THEN to_timestamp($1, 'YYYYMMDD')::timestamp
    ELSE $1::timestamp END $$;
CREATE OR REPLACE FUNCTION tsql.to_datetime(text) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN btrim($1) = '' THEN timestamp '1900-01-01' ELSE $1::timestamp END $$;
CREATE OR REPLACE FUNCTION tsql.to_datetime(timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT $1 $$;
CREATE OR REPLACE FUNCTION tsql.to_datetime(numeric) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT timestamp '1900-01-01' + $1 * interval '1 day' $$;
CREATE OR REPLACE FUNCTION tsql.to_date(text) RETURNS date LANGUAGE sql STABLE AS $$ SELECT tsql.to_datetime($1)::date $$;
CREATE OR REPLACE FUNCTION tsql.to_date(timestamp) RETURNS date LANGUAGE sql IMMUTABLE AS $$ SELECT $1::date $$;
CREATE OR REPLACE FUNCTION tsql.to_int(text) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN btrim($1) = '' THEN 0 ELSE btrim($1)::integer END $$;
CREATE OR REPLACE FUNCTION tsql.to_int(integer) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT $1 $$;
CREATE OR REPLACE FUNCTION tsql.to_int(numeric) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT trunc($1)::integer $$;
CREATE OR REPLACE FUNCTION tsql.to_int(double precision) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT trunc($1)::integer $$;
CREATE OR REPLACE FUNCTION tsql.to_bigint(text) RETURNS bigint LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN btrim($1) = '' THEN 0 ELSE btrim($1)::bigint END $$;
CREATE OR REPLACE FUNCTION tsql.to_bigint(numeric) RETURNS bigint LANGUAGE sql IMMUTABLE AS $$ SELECT trunc($1)::bigint $$;
CREATE OR REPLACE FUNCTION tsql.to_bit(text) RETURNS smallint LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN $1 IS NULL THEN NULL WHEN lower(btrim($1)) = 'true' THEN 1 WHEN lower(btrim($1)) = 'false' THEN 0
    WHEN btrim($1)::numeric <> 0 THEN 1 ELSE 0 END::smallint $$;
CREATE OR REPLACE FUNCTION tsql.to_bit(numeric) RETURNS smallint LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN $1 IS NULL THEN NULL WHEN $1 <> 0 THEN 1 ELSE 0 END::smallint $$;

CREATE OR REPLACE FUNCTION tsql.datefirst() RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT COALESCE(NULLIF(current_setting('tsql.datefirst', true), '')::integer, 7) $$;
CREATE OR REPLACE FUNCTION tsql.dateadd(text, numeric, timestamp) RETURNS timestamp LANGUAGE sql STABLE AS $$
  SELECT CASE lower($1)
    WHEN 'year' THEN $3 + make_interval(years => trunc($2)::int) WHEN 'yy' THEN $3 + make_interval(years => trunc($2)::int) WHEN 'yyyy' THEN $3 + make_interval(years => trunc($2)::int)
    WHEN 'quarter' THEN $3 + make_interval(months => 3 * trunc($2)::int) WHEN 'qq' THEN $3 + make_interval(months => 3 * trunc($2)::int) WHEN 'q' THEN $3 + make_interval(months => 3 * trunc($2)::int)
    WHEN 'month' THEN $3 + make_interval(months => trunc($2)::int) WHEN 'mm' THEN $3 + make_interval(months => trunc($2)::int) WHEN 'm' THEN $3 + make_interval(months => trunc($2)::int)
    WHEN 'week' THEN $3 + make_interval(weeks => trunc($2)::int) WHEN 'wk' THEN $3 + make_interval(weeks => trunc($2)::int) WHEN 'ww' THEN $3 + make_interval(weeks => trunc($2)::int)
    WHEN 'hour' THEN $3 + trunc($2) * interval '1 hour' WHEN 'hh' THEN $3 + trunc($2) * interval '1 hour'
    WHEN 'minute' THEN $3 + trunc($2) * interval '1 minute' WHEN 'mi' THEN $3 + trunc($2) * interval '1 minute' WHEN 'n' THEN $3 + trunc($2) * interval '1 minute'
    WHEN 'second' THEN $3 + trunc($2) * interval '1 second' WHEN 'ss' THEN $3 + trunc($2) * interval '1 second' WHEN 's' THEN $3 + trunc($2) * interval '1 second'
    WHEN 'millisecond' THEN $3 + trunc($2) * interval '1 millisecond' WHEN 'ms' THEN $3 + trunc($2) * interval '1 millisecond'
    ELSE $3 + make_interval(days => trunc($2)::int) END $$;
CREATE OR REPLACE FUNCTION tsql.datediff(text, timestamp, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE
    WHEN lower($1) IN ('year', 'yy', 'yyyy') THEN (extract(year FROM $3) - extract(year FROM $2))::int
    WHEN lower($1) IN ('quarter', 'qq', 'q') THEN ((extract(year FROM $3) * 4 + extract(quarter FROM $3)) - (extract(year FROM $2) * 4 + extract(quarter FROM $2)))::int
    WHEN lower($1) IN ('month', 'mm', 'm') THEN ((extract(year FROM $3) * 12 + extract(month FROM $3)) - (extract(year FROM $2) * 12 + extract(month FROM $2)))::int
    WHEN lower($1) IN ('week', 'wk', 'ww') THEN ((($3::date - extract(dow FROM $3)::int) - ($2::date - extract(dow FROM $2)::int)) / 7)::int
    WHEN lower($1) IN ('hour', 'hh') THEN ((extract(epoch FROM date_trunc('hour', $3)) - extract(epoch FROM date_trunc('hour', $2))) / 3600)::int
    WHEN lower($1) IN ('minute', 'mi', 'n') THEN ((extract(epoch FROM date_trunc('minute', $3)) - extract(epoch FROM date_trunc('minute', $2))) / 60)::int
    WHEN lower($1) IN ('second', 'ss', 's') THEN (extract(epoch FROM date_trunc('second', $3)) - extract(epoch FROM date_trunc('second', $2)))::int
    WHEN lower($1) IN ('millisecond', 'ms') THEN ((extract(epoch FROM $3) - extract(epoch FROM $2)) * 1000)::int
    ELSE ($3::date - $2::date) END $$;
CREATE OR REPLACE FUNCTION tsql.datepart(text, timestamp) RETURNS integer LANGUAGE sql STABLE AS $$
  SELECT CASE
    WHEN lower($1) IN ('year', 'yy', 'yyyy') THEN extract(year FROM $2)::int
    WHEN lower($1) IN ('quarter', 'qq', 'q') THEN extract(quarter FROM $2)::int
    WHEN lower($1) IN ('month', 'mm', 'm') THEN extract(month FROM $2)::int
    WHEN lower($1) IN ('dayofyear', 'dy', 'y') THEN extract(doy FROM $2)::int
    WHEN lower($1) IN ('day', 'dd', 'd') THEN extract(day FROM $2)::int
    WHEN lower($1) IN ('week', 'wk', 'ww') THEN ((extract(doy FROM $2)::int - 1 + ((extract(isodow FROM date_trunc('year', $2))::int - tsql.datefirst() + 7) % 7)) / 7 + 1)
    WHEN lower($1) IN ('weekday', 'dw', 'w') THEN ((extract(isodow FROM $2)::int - tsql.datefirst() + 7) % 7) + 1
    WHEN lower($1) IN ('hour', 'hh') THEN extract(hour FROM $2)::int
    WHEN lower($1) IN ('minute', 'mi', 'n') THEN extract(minute FROM $2)::int
    WHEN lower($1) IN ('second', 'ss', 's') THEN floor(extract(second FROM $2))::int
    WHEN lower($1) IN ('millisecond', 'ms') THEN (extract(milliseconds FROM $2)::int % 1000)
    ELSE NULL END $$;
CREATE OR REPLACE FUNCTION tsql.datename(text, timestamp) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT CASE WHEN lower($1) IN ('month', 'mm', 'm') THEN to_char($2, 'FMMonth')
    WHEN lower($1) IN ('weekday', 'dw', 'w') THEN to_char($2, 'FMDay')
    ELSE tsql.datepart($1, $2)::text END::citext $$;

CREATE OR REPLACE FUNCTION tsql.proc_id(text, text) RETURNS integer LANGUAGE sql IMMUTABLE AS $$ SELECT abs(hashtext(lower($1) || '.' || lower($2))) $$;
CREATE OR REPLACE FUNCTION tsql.object_id(text) RETURNS integer LANGUAGE plpgsql STABLE AS $$
  DECLARE n text := lower(replace(replace(replace($1, '[', ''), ']', ''), '""', '')); s text; o text; r integer;
  BEGIN
    IF n IS NULL THEN RETURN NULL; END IF;
    IF n LIKE '%.%.%' THEN n := substr(n, position('.' IN n) + 1); END IF;
    IF position('.' IN n) > 0 THEN s := split_part(n, '.', 1); o := split_part(n, '.', 2); ELSE s := NULL; o := n; END IF;
    SELECT c.oid::int INTO r FROM pg_class c JOIN pg_namespace ns ON ns.oid = c.relnamespace
      WHERE c.relname = o AND (ns.nspname = s OR (s IS NULL AND ns.nspname = ANY (current_schemas(false)))) AND c.relkind IN ('r', 'v', 'p') LIMIT 1;
    IF r IS NOT NULL THEN RETURN r; END IF;
    SELECT tsql.proc_id(p.schema_name, p.proc_name) INTO r FROM tsql.procs p WHERE p.proc_name = o AND (p.schema_name = s OR s IS NULL) LIMIT 1;
    RETURN r;
  END $$;

CREATE OR REPLACE VIEW tsql.sysobjects AS
  SELECT c.relname::citext AS name, c.oid::int AS id, (CASE c.relkind WHEN 'v' THEN 'V ' ELSE 'U ' END)::citext AS xtype,
         (CASE c.relkind WHEN 'v' THEN 'V ' ELSE 'U ' END)::citext AS type, 1 AS uid, LOCALTIMESTAMP(3) AS crdate, n.nspname::citext AS schema_name
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
  WHERE c.relkind IN ('r', 'v', 'p') AND n.nspname NOT IN ('pg_catalog', 'information_schema', 'tsql', 'pg_toast')
  UNION ALL
  SELECT p.proc_name::citext, tsql.proc_id(p.schema_name, p.proc_name), 'P '::citext, 'P '::citext, 1, p.create_date, p.schema_name::citext FROM tsql.procs p;
CREATE OR REPLACE VIEW tsql.sys_objects AS
  SELECT name, id AS object_id, 1 AS schema_id, btrim(type)::citext AS type,
         (CASE btrim(type) WHEN 'U' THEN 'USER_TABLE' WHEN 'V' THEN 'VIEW' ELSE 'SQL_STORED_PROCEDURE' END)::citext AS type_desc,
         crdate AS create_date, crdate AS modify_date FROM tsql.sysobjects;
CREATE OR REPLACE VIEW tsql.sys_tables AS SELECT name, object_id, schema_id, type, type_desc, create_date FROM tsql.sys_objects WHERE type = 'U';
CREATE OR REPLACE VIEW tsql.sys_procedures AS SELECT name, object_id, schema_id, type, type_desc, create_date FROM tsql.sys_objects WHERE type = 'P';
CREATE OR REPLACE VIEW tsql.sys_schemas AS SELECT nspname::citext AS name, oid::int AS schema_id, 1 AS principal_id FROM pg_namespace
  WHERE nspname NOT LIKE 'pg\_%' AND nspname NOT IN ('information_schema', 'tsql', 'public');
CREATE OR REPLACE VIEW tsql.sys_columns AS
  SELECT a.attrelid::int AS object_id, COALESCE(m.column_name, a.attname)::citext AS name, a.attnum::int AS column_id,
         (NOT a.attnotnull)::int AS is_nullable, (a.attidentity <> '')::int AS is_identity
  FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace
  LEFT JOIN tsql.columns m ON m.schema_name = n.nspname AND m.table_name = c.relname AND m.col_lower = a.attname
  WHERE a.attnum > 0 AND NOT a.attisdropped AND c.relkind IN ('r', 'v') AND n.nspname NOT IN ('pg_catalog', 'information_schema', 'tsql', 'pg_toast');
CREATE OR REPLACE VIEW tsql.syscolumns AS SELECT object_id AS id, name, column_id AS colid, is_nullable AS isnullable FROM tsql.sys_columns;
CREATE OR REPLACE VIEW tsql.sys_databases AS
  SELECT (CASE WHEN d.datname = 'postgres' THEN 'master' ELSE COALESCE(shobj_description(d.oid, 'pg_database'), d.datname) END)::citext AS name,
         d.oid::int AS database_id, 0 AS state, 'ONLINE'::citext AS state_desc, LOCALTIMESTAMP(3) AS create_date
  FROM pg_database d WHERE NOT d.datistemplate;
CREATE OR REPLACE VIEW tsql.sysdatabases AS SELECT name, database_id AS dbid, create_date AS crdate FROM tsql.sys_databases;
CREATE OR REPLACE VIEW tsql.sys_server_principals AS
  SELECT (CASE WHEN r.rolsuper AND r.rolname = current_user THEN 'sa' ELSE r.rolname END)::citext AS name, r.oid::int AS principal_id,
         (CASE WHEN r.rolcanlogin THEN 'S' ELSE 'R' END)::citext AS type,
         (CASE WHEN r.rolcanlogin THEN 'SQL_LOGIN' ELSE 'SERVER_ROLE' END)::citext AS type_desc, 0 AS is_disabled,
         'master'::citext AS default_database_name
  FROM pg_roles r WHERE r.rolname NOT LIKE 'pg\_%';
CREATE OR REPLACE VIEW tsql.sys_sql_logins AS SELECT name, principal_id, type, type_desc, is_disabled, default_database_name FROM tsql.sys_server_principals WHERE type = 'S';
CREATE OR REPLACE VIEW tsql.syslogins AS SELECT name, name AS loginname, principal_id AS sid FROM tsql.sys_sql_logins;
CREATE OR REPLACE VIEW tsql.sysusers AS
  SELECT name, (CASE name::text WHEN 'dbo' THEN 1 WHEN 'guest' THEN 2 WHEN 'public' THEN 0 END) AS uid,
         (name::text = 'public')::int AS issqlrole, 0 AS isapprole, (name::text <> 'public')::int AS issqluser, 1 AS hasdbaccess
  FROM (VALUES ('dbo'::citext), ('guest'::citext), ('public'::citext)) v(name)
  UNION ALL
  SELECT name, 100 + row_number() OVER (ORDER BY create_date, name)::int, (kind = 'R')::int, 0, (kind = 'S')::int, 1 FROM tsql.principals;
CREATE OR REPLACE VIEW tsql.sys_database_principals AS
  SELECT name, uid AS principal_id, (CASE WHEN issqlrole = 1 THEN 'R' ELSE 'S' END)::citext AS type FROM tsql.sysusers;
"
End Module
