-- Stand-in for SQL Server's system catalog (sys.*, INFORMATION_SCHEMA, sysfiles, sysindexes,
-- master.dbo.sysdatabases) and its built-in functions (DB_ID, OBJECT_ID, COLUMNPROPERTY,
-- SERVERPROPERTY, ISNUMERIC, LEN, ...), written as PostgreSQL views and functions over pg_catalog.
-- A SQL Server database is a PostgreSQL schema; names are stored lower-cased and tds.names keeps the
-- spelling the program gave them. The stand-in runs this script at every start (idempotent).
CREATE SCHEMA IF NOT EXISTS tds;
CREATE SCHEMA IF NOT EXISTS sys;
CREATE SCHEMA IF NOT EXISTS tds_is;
CREATE SCHEMA IF NOT EXISTS master;
CREATE EXTENSION IF NOT EXISTS citext SCHEMA tds;
CREATE EXTENSION IF NOT EXISTS pgstattuple SCHEMA tds;

-- SQL Server compares bit columns with 0 and 1; bit is boolean here, so integers turn into booleans.
UPDATE pg_cast SET castcontext = 'i' WHERE castsource = 'int4'::regtype AND casttarget = 'bool'::regtype AND castcontext <> 'i';

CREATE TABLE IF NOT EXISTS tds.names (sch text NOT NULL, tbl text NOT NULL, col text NOT NULL, name text NOT NULL, PRIMARY KEY (sch, tbl, col));
CREATE TABLE IF NOT EXISTS tds.config (name text PRIMARY KEY, value bigint NOT NULL);
CREATE TABLE IF NOT EXISTS tds.linked_servers (server_id serial, name text PRIMARY KEY, product text, provider text, data_source text, catalog text, login text, password text);
INSERT INTO tds.names VALUES ('', 'master', '', 'master') ON CONFLICT DO NOTHING;

DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator o JOIN pg_namespace n ON n.oid = o.oprnamespace WHERE n.nspname = 'tds' AND o.oprname = '+') THEN
    CREATE OPERATOR tds.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
  END IF;
END $$;

CREATE OR REPLACE FUNCTION tds.nm(s text, t text, c text, d text) RETURNS text LANGUAGE sql STABLE AS
$$ SELECT coalesce((SELECT name FROM tds.names WHERE sch = s AND tbl = t AND col = c), d) $$;
CREATE OR REPLACE FUNCTION tds.ixname(n text) RETURNS text LANGUAGE sql IMMUTABLE AS
$$ SELECT regexp_replace(n, '\$[0-9]+$', '') $$;
CREATE OR REPLACE FUNCTION tds.is_db(s text) RETURNS boolean LANGUAGE sql STABLE AS
$$ SELECT s NOT IN ('tds', 'sys', 'tds_is', 'public', 'information_schema') AND s NOT LIKE 'pg\_%' $$;

-- SQL Server type names and ids for a PostgreSQL column type.
CREATE OR REPLACE FUNCTION tds.typename(t oid) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE t WHEN 23 THEN 'int' WHEN 20 THEN 'bigint' WHEN 21 THEN 'smallint' WHEN 16 THEN 'bit'
    WHEN 701 THEN 'float' WHEN 700 THEN 'real' WHEN 1700 THEN 'decimal' WHEN 1043 THEN 'nvarchar'
    WHEN 25 THEN 'nvarchar' WHEN 1042 THEN 'nchar' WHEN 1114 THEN 'datetime' WHEN 1184 THEN 'datetimeoffset'
    WHEN 1082 THEN 'date' WHEN 2950 THEN 'uniqueidentifier' WHEN 17 THEN 'varbinary' ELSE 'sql_variant' END $$;
CREATE OR REPLACE FUNCTION tds.typeid(t oid) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tds.typename(t) WHEN 'int' THEN 56 WHEN 'bigint' THEN 127 WHEN 'smallint' THEN 52 WHEN 'bit' THEN 104
    WHEN 'float' THEN 62 WHEN 'real' THEN 59 WHEN 'decimal' THEN 106 WHEN 'nvarchar' THEN 231 WHEN 'nchar' THEN 239
    WHEN 'datetime' THEN 61 WHEN 'datetimeoffset' THEN 43 WHEN 'date' THEN 40 WHEN 'uniqueidentifier' THEN 36
    WHEN 'varbinary' THEN 165 ELSE 98 END $$;
CREATE OR REPLACE FUNCTION tds.charlen(t oid, m int) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN t IN (1043, 1042) THEN CASE WHEN m > 4 THEN m - 4 ELSE -1 END WHEN t IN (25, 17) THEN -1 ELSE NULL END $$;
CREATE OR REPLACE FUNCTION tds.maxlen(t oid, m int) RETURNS smallint LANGUAGE sql IMMUTABLE AS $$
  SELECT (CASE WHEN t IN (1043, 1042, 25, 17) THEN CASE WHEN tds.charlen(t, m) > 0 AND t <> 17 THEN tds.charlen(t, m) * 2 ELSE -1 END
    WHEN t IN (23, 700) THEN 4 WHEN t IN (20, 701, 1114) THEN 8 WHEN t = 21 THEN 2 WHEN t = 16 THEN 1 WHEN t = 1700 THEN 17
    WHEN t = 1082 THEN 3 WHEN t = 2950 THEN 16 ELSE 8016 END)::smallint $$;
CREATE OR REPLACE FUNCTION tds.prec(t oid, m int) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE t WHEN 23 THEN 10 WHEN 20 THEN 19 WHEN 21 THEN 5 WHEN 16 THEN 1 WHEN 701 THEN 53 WHEN 700 THEN 24
    WHEN 1700 THEN CASE WHEN m > 4 THEN ((m - 4) >> 16) & 65535 ELSE 38 END WHEN 1114 THEN 23 WHEN 1082 THEN 10 ELSE 0 END $$;
CREATE OR REPLACE FUNCTION tds.scale(t oid, m int) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN t = 1700 THEN CASE WHEN m > 4 THEN (m - 4) & 65535 ELSE 0 END WHEN t = 1114 THEN 3 ELSE 0 END $$;

-- OBJECT_ID, DB_ID, DB_NAME, COLUMNPROPERTY, SERVERPROPERTY, IDENT_CURRENT
CREATE OR REPLACE FUNCTION tds.object_id(n text, t text DEFAULT NULL) RETURNS int LANGUAGE plpgsql STABLE AS $$
DECLARE parts text[]; np int; s text; o text; r int;
BEGIN
  IF n IS NULL THEN RETURN NULL; END IF;
  parts := string_to_array(replace(replace(n, '[', ''), ']', ''), '.');
  np := array_length(parts, 1);
  o := left(lower(parts[np]), 63);  -- PostgreSQL keeps the first 63 bytes of a longer name
  IF np >= 3 AND parts[np - 2] <> '' THEN s := lower(parts[np - 2]); ELSE s := current_schema(); END IF;
  IF left(o, 1) = '#' THEN s := 'pg_temp'; END IF;
  SELECT c.oid::int INTO r FROM pg_class c JOIN pg_namespace ns ON ns.oid = c.relnamespace
    WHERE ns.nspname = s AND c.relname = o AND c.relkind IN ('r', 'p', 'v', 'm');
  IF r IS NOT NULL THEN RETURN r; END IF;
  SELECT k.oid::int INTO r FROM pg_constraint k JOIN pg_namespace ns ON ns.oid = k.connamespace WHERE ns.nspname = s AND k.conname = o LIMIT 1;
  IF r IS NOT NULL THEN RETURN r; END IF;
  SELECT p.oid::int INTO r FROM pg_proc p JOIN pg_namespace ns ON ns.oid = p.pronamespace WHERE ns.nspname = s AND p.proname = o LIMIT 1;
  RETURN r;
END $$;
CREATE OR REPLACE FUNCTION tds.db_id(n text DEFAULT NULL) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT oid::int FROM pg_namespace WHERE nspname = lower(coalesce(n, current_schema())) AND tds.is_db(nspname) $$;
CREATE OR REPLACE FUNCTION tds.db_name(i int DEFAULT NULL) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT tds.nm('', nspname, '', nspname) FROM pg_namespace WHERE oid = coalesce(i, tds.db_id())::oid $$;
CREATE OR REPLACE FUNCTION tds.columnproperty(id int, col text, prop text) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT CASE lower(prop)
    WHEN 'precision' THEN coalesce(tds.charlen(a.atttypid, a.atttypmod), tds.prec(a.atttypid, a.atttypmod))
    WHEN 'scale' THEN tds.scale(a.atttypid, a.atttypmod)
    WHEN 'allowsnull' THEN CASE WHEN a.attnotnull THEN 0 ELSE 1 END
    WHEN 'isidentity' THEN CASE WHEN a.attidentity <> '' THEN 1 ELSE 0 END
    WHEN 'columnid' THEN a.attnum::int
    ELSE NULL END
  FROM pg_attribute a WHERE a.attrelid = id::oid AND a.attname = lower(col) AND NOT a.attisdropped $$;
CREATE OR REPLACE FUNCTION tds.serverproperty(p text) RETURNS text LANGUAGE sql STABLE AS $$
  SELECT CASE lower(p) WHEN 'productversion' THEN '12.0.2000.8' WHEN 'engineedition' THEN '2'
    WHEN 'edition' THEN 'Standard Edition (64-bit) (PostgreSQL ' || current_setting('server_version') || ' stand-in)'
    WHEN 'productlevel' THEN 'RTM' WHEN 'servername' THEN 'LOCALHOST' WHEN 'machinename' THEN 'LOCALHOST'
    WHEN 'collation' THEN 'SQL_Latin1_General_CP1_CI_AS' WHEN 'isintegratedsecurityonly' THEN '0' ELSE NULL END $$;
CREATE OR REPLACE FUNCTION tds.ident_current(n text) RETURNS numeric LANGUAGE plpgsql STABLE AS $$
DECLARE sq text; v numeric;
BEGIN
  SELECT pg_get_serial_sequence(quote_ident(current_schema()) || '.' || quote_ident(c.relname), a.attname) INTO sq
    FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid WHERE c.oid = tds.object_id(n)::oid AND a.attidentity <> '';
  IF sq IS NULL THEN RETURN NULL; END IF;
  EXECUTE 'SELECT last_value FROM ' || sq INTO v; RETURN v;
END $$;

-- Scalar functions of T-SQL that PostgreSQL spells otherwise.
CREATE OR REPLACE FUNCTION tds.len(s text) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT length(rtrim(s)) $$;
CREATE OR REPLACE FUNCTION tds.charindex(f text, s text, st int DEFAULT 1) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN strpos(substr(s, greatest(st, 1)), f) = 0 THEN 0 ELSE strpos(substr(s, greatest(st, 1)), f) + greatest(st, 1) - 1 END $$;
CREATE OR REPLACE FUNCTION tds.isnumeric(s text) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN s ~ '^\s*[-+]?\$?\s*(\d[\d,]*\.?\d*|\.\d+)([eEdD][-+]?\d+)?\s*$' THEN 1 ELSE 0 END $$;
CREATE OR REPLACE FUNCTION tds.isnumeric(s double precision) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN s IS NULL THEN 0 ELSE 1 END $$;
CREATE OR REPLACE FUNCTION tds.isnumeric(s numeric) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN s IS NULL THEN 0 ELSE 1 END $$;
CREATE OR REPLACE FUNCTION tds.round(x double precision, n int) RETURNS double precision LANGUAGE sql IMMUTABLE AS $$ SELECT round(x::numeric, n)::double precision $$;
CREATE OR REPLACE FUNCTION tds.round(x double precision, n int, f int) RETURNS double precision LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN f = 0 THEN round(x::numeric, n) ELSE trunc(x::numeric, n) END::double precision $$;
CREATE OR REPLACE FUNCTION tds.space(n int) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT repeat(' ', n) $$;
CREATE OR REPLACE FUNCTION tds.square(x double precision) RETURNS double precision LANGUAGE sql IMMUTABLE AS $$ SELECT x * x $$;
CREATE OR REPLACE FUNCTION tds.year(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT extract(year FROM d)::int $$;
CREATE OR REPLACE FUNCTION tds.month(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT extract(month FROM d)::int $$;
CREATE OR REPLACE FUNCTION tds.day(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$ SELECT extract(day FROM d)::int $$;
CREATE OR REPLACE FUNCTION tds.unit(p text) RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE lower(p) WHEN 'yy' THEN 'year' WHEN 'yyyy' THEN 'year' WHEN 'qq' THEN 'quarter' WHEN 'q' THEN 'quarter'
    WHEN 'mm' THEN 'month' WHEN 'm' THEN 'month' WHEN 'dd' THEN 'day' WHEN 'd' THEN 'day' WHEN 'dy' THEN 'doy' WHEN 'y' THEN 'doy'
    WHEN 'dayofyear' THEN 'doy' WHEN 'wk' THEN 'week' WHEN 'ww' THEN 'week' WHEN 'dw' THEN 'dow' WHEN 'weekday' THEN 'dow'
    WHEN 'hh' THEN 'hour' WHEN 'mi' THEN 'minute' WHEN 'n' THEN 'minute' WHEN 'ss' THEN 'second' WHEN 's' THEN 'second'
    WHEN 'ms' THEN 'millisecond' ELSE lower(p) END $$;
CREATE OR REPLACE FUNCTION tds.dateadd(p text, n double precision, d timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tds.unit(p) WHEN 'quarter' THEN d + make_interval(months => 3 * n::int) WHEN 'year' THEN d + make_interval(years => n::int)
    WHEN 'month' THEN d + make_interval(months => n::int) WHEN 'week' THEN d + make_interval(days => 7 * n::int)
    WHEN 'doy' THEN d + make_interval(days => n::int) WHEN 'dow' THEN d + make_interval(days => n::int)
    ELSE d + (trunc(n)::text || ' ' || tds.unit(p))::interval END $$;
CREATE OR REPLACE FUNCTION tds.datediff(p text, a timestamp, b timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT (CASE tds.unit(p)
    WHEN 'year' THEN extract(year FROM b) - extract(year FROM a)
    WHEN 'quarter' THEN (extract(year FROM b) - extract(year FROM a)) * 4 + extract(quarter FROM b) - extract(quarter FROM a)
    WHEN 'month' THEN (extract(year FROM b) - extract(year FROM a)) * 12 + extract(month FROM b) - extract(month FROM a)
    WHEN 'week' THEN (date_trunc('week', b + interval '1 day')::date - date_trunc('week', a + interval '1 day')::date) / 7
    WHEN 'hour' THEN floor(extract(epoch FROM date_trunc('hour', b)) / 3600) - floor(extract(epoch FROM date_trunc('hour', a)) / 3600)
    WHEN 'minute' THEN floor(extract(epoch FROM date_trunc('minute', b)) / 60) - floor(extract(epoch FROM date_trunc('minute', a)) / 60)
    WHEN 'second' THEN floor(extract(epoch FROM date_trunc('second', b))) - floor(extract(epoch FROM date_trunc('second', a)))
    WHEN 'millisecond' THEN floor(extract(epoch FROM b) * 1000) - floor(extract(epoch FROM a) * 1000)
    ELSE b::date - a::date END)::int $$;
CREATE OR REPLACE FUNCTION tds.datepart(p text, d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE tds.unit(p) WHEN 'dow' THEN extract(dow FROM d)::int + 1 ELSE date_part(tds.unit(p), d)::int END $$;

-- sys.* catalog views of the current database (the first schema of the search path).
CREATE OR REPLACE VIEW sys.tables AS
SELECT c.oid::int AS object_id, tds.nm(n.nspname, c.relname, '', c.relname)::tds.citext AS name, 1 AS schema_id,
       'U'::text AS type, 'USER_TABLE'::text AS type_desc, 0 AS parent_object_id, false AS is_ms_shipped
FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
WHERE n.nspname = current_schema() AND c.relkind IN ('r', 'p');

CREATE OR REPLACE VIEW sys.columns AS
SELECT c.oid::int AS object_id, tds.nm(n.nspname, c.relname, a.attname, a.attname)::tds.citext AS name, a.attnum::int AS column_id,
       tds.typeid(a.atttypid) AS system_type_id, tds.typeid(a.atttypid) AS user_type_id, tds.maxlen(a.atttypid, a.atttypmod) AS max_length,
       tds.prec(a.atttypid, a.atttypmod)::smallint AS precision, tds.scale(a.atttypid, a.atttypmod)::smallint AS scale,
       NOT a.attnotnull AS is_nullable, a.attidentity <> '' AS is_identity, a.attgenerated <> '' AS is_computed
FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace
WHERE n.nspname = current_schema() AND a.attnum > 0 AND NOT a.attisdropped AND c.relkind IN ('r', 'p', 'v');

CREATE OR REPLACE VIEW sys.indexes AS
SELECT i.indrelid::int AS object_id, tds.ixname(ic.relname)::tds.citext AS name, i.indexrelid::int AS index_id,
       (CASE WHEN i.indisprimary THEN 1 ELSE 2 END)::smallint AS type,
       (CASE WHEN i.indisprimary THEN 'CLUSTERED' ELSE 'NONCLUSTERED' END)::text AS type_desc,
       i.indisunique AS is_unique, i.indisprimary AS is_primary_key, false AS is_unique_constraint, 1 AS data_space_id, false AS is_disabled
FROM pg_index i JOIN pg_class ic ON ic.oid = i.indexrelid JOIN pg_class c ON c.oid = i.indrelid JOIN pg_namespace n ON n.oid = c.relnamespace
WHERE n.nspname = current_schema();

CREATE OR REPLACE VIEW sys.index_columns AS
SELECT i.indrelid::int AS object_id, i.indexrelid::int AS index_id, k.ord::int AS index_column_id, k.attnum::int AS column_id,
       k.ord::smallint AS key_ordinal, 0::smallint AS partition_ordinal, false AS is_descending_key, false AS is_included_column
FROM pg_index i JOIN pg_class c ON c.oid = i.indrelid JOIN pg_namespace n ON n.oid = c.relnamespace
CROSS JOIN LATERAL unnest(i.indkey::int2[]) WITH ORDINALITY AS k(attnum, ord)
WHERE n.nspname = current_schema();

CREATE OR REPLACE VIEW sys.foreign_keys AS
SELECT k.oid::int AS object_id, k.conname::tds.citext AS name, k.conrelid::int AS parent_object_id, k.confrelid::int AS referenced_object_id,
       'F'::text AS type, 'FOREIGN_KEY_CONSTRAINT'::text AS type_desc, 1 AS schema_id, false AS is_disabled,
       (CASE k.confdeltype WHEN 'c' THEN 1 WHEN 'n' THEN 2 WHEN 'd' THEN 3 ELSE 0 END)::smallint AS delete_referential_action,
       (CASE k.confupdtype WHEN 'c' THEN 1 WHEN 'n' THEN 2 WHEN 'd' THEN 3 ELSE 0 END)::smallint AS update_referential_action
FROM pg_constraint k JOIN pg_namespace n ON n.oid = k.connamespace
WHERE k.contype = 'f' AND n.nspname = current_schema();

CREATE OR REPLACE VIEW sys.objects AS
SELECT object_id, name, 1 AS schema_id, 0 AS parent_object_id, type, type_desc FROM sys.tables
UNION ALL
SELECT c.oid::int, tds.nm(n.nspname, c.relname, '', c.relname)::tds.citext, 1, 0, 'V', 'VIEW'
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = current_schema() AND c.relkind = 'v'
UNION ALL
SELECT k.oid::int, k.conname::tds.citext, 1, k.conrelid::int,
       CASE k.contype WHEN 'p' THEN 'PK' WHEN 'f' THEN 'F' WHEN 'u' THEN 'UQ' ELSE 'C' END,
       CASE k.contype WHEN 'p' THEN 'PRIMARY_KEY_CONSTRAINT' WHEN 'f' THEN 'FOREIGN_KEY_CONSTRAINT' WHEN 'u' THEN 'UNIQUE_CONSTRAINT' ELSE 'CHECK_CONSTRAINT' END
  FROM pg_constraint k JOIN pg_namespace n ON n.oid = k.connamespace WHERE n.nspname = current_schema()
UNION ALL
SELECT p.oid::int, tds.nm(n.nspname, p.proname, '', p.proname)::tds.citext, 1, 0, 'P', 'SQL_STORED_PROCEDURE'
  FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace WHERE n.nspname = current_schema();

CREATE OR REPLACE VIEW sys.sysobjects AS
SELECT name, object_id AS id, type::char(2) AS xtype, 1 AS uid, parent_object_id AS parent_obj, type::char(2) AS type FROM sys.objects;

CREATE OR REPLACE VIEW sys.sysindexes AS
SELECT i.indrelid::int AS id, i.indexrelid::int AS indid, tds.ixname(ic.relname)::tds.citext AS name,
       (pg_relation_size(i.indexrelid) / 8192)::int AS used, (pg_relation_size(i.indexrelid) / 8192)::int AS reserved,
       (pg_relation_size(i.indexrelid) / 8192)::int AS dpages, greatest(c.reltuples, 0)::bigint AS rows, greatest(c.reltuples, 0)::bigint AS rowcnt
FROM pg_index i JOIN pg_class ic ON ic.oid = i.indexrelid JOIN pg_class c ON c.oid = i.indrelid JOIN pg_namespace n ON n.oid = c.relnamespace
WHERE n.nspname = current_schema();

-- One data file (status 2) with the pages the database's tables and indexes use, and one log file
-- (status 66) sized by the WAL directory; PostgreSQL sets no maximum size (-1).
CREATE OR REPLACE VIEW sys.sysfiles AS
SELECT 1::smallint AS fileid, 1::smallint AS groupid,
       greatest(128, coalesce((SELECT sum(pg_total_relation_size(c.oid)) FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
                                WHERE n.nspname = current_schema() AND c.relkind IN ('r', 'p', 'm')), 0) / 8192)::int AS size,
       -1 AS maxsize, 10 AS growth, 2 AS status, 0 AS perf, tds.db_name()::text AS name,
       (current_setting('data_directory') || '/base/' || (SELECT oid FROM pg_database WHERE datname = current_database()))::text AS filename
UNION ALL
SELECT 2::smallint, 0::smallint, greatest(128, coalesce((SELECT sum(size) FROM pg_ls_waldir()), 0) / 8192)::int, -1, 10, 66, 0,
       (tds.db_name() || '_log')::text, (current_setting('data_directory') || '/pg_wal')::text;

CREATE OR REPLACE VIEW sys.sysdatabases AS
SELECT tds.nm('', n.nspname, '', n.nspname)::tds.citext AS name, n.oid::int AS dbid, 0 AS sid, 0 AS mode, 0 AS status,
       now()::timestamp AS crdate, 120 AS cmptlevel, (current_setting('data_directory') || '/base')::text AS filename
FROM pg_namespace n WHERE tds.is_db(n.nspname);
CREATE OR REPLACE VIEW sys.databases AS
SELECT name, dbid AS database_id, crdate AS create_date, 120::smallint AS compatibility_level, 0 AS state, 'ONLINE'::text AS state_desc FROM sys.sysdatabases;

CREATE OR REPLACE VIEW sys.servers AS
SELECT 0 AS server_id, 'LOCALHOST'::tds.citext AS name, 'SQL Server'::text AS product, 'SQLNCLI'::text AS provider,
       'LOCALHOST'::text AS data_source, NULL::text AS catalog, false AS is_linked, false AS is_remote_login_enabled
UNION ALL
SELECT server_id, name::tds.citext, product, provider, data_source, catalog, true, true FROM tds.linked_servers;

-- Memory the PostgreSQL server process serving this session holds.
CREATE OR REPLACE VIEW sys.dm_os_process_memory AS
SELECT coalesce((regexp_match(pg_read_file('/proc/self/status'), 'VmRSS:\s+(\d+)'))[1]::bigint, 0) AS physical_memory_in_use_kb,
       0::bigint AS large_page_allocations_kb, 0::bigint AS locked_page_allocations_kb, 0 AS memory_utilization_percentage;

-- Leaf fragmentation of the table's B-tree indexes (pgstattuple).
CREATE OR REPLACE FUNCTION sys.dm_db_index_physical_stats(db int, obj int, idx int, part int, mode text)
RETURNS TABLE (database_id int, object_id int, index_id int, partition_number int, index_type_desc text, avg_fragmentation_in_percent double precision, page_count bigint)
LANGUAGE plpgsql AS $$
DECLARE r record; f double precision; pc bigint;
BEGIN
  FOR r IN SELECT i.indexrelid, i.indrelid FROM pg_index i JOIN pg_class ic ON ic.oid = i.indexrelid JOIN pg_am am ON am.oid = ic.relam
           WHERE (obj IS NULL OR i.indrelid = obj::oid) AND (idx IS NULL OR i.indexrelid = idx::oid) AND am.amname = 'btree' LOOP
    SELECT s.leaf_fragmentation, s.leaf_pages INTO f, pc FROM tds.pgstatindex(r.indexrelid::regclass) s;
    IF f IS NULL OR f = 'NaN' THEN f := 0; END IF;
    database_id := coalesce(db, tds.db_id()); object_id := r.indrelid::int; index_id := r.indexrelid::int; partition_number := 1;
    index_type_desc := 'NONCLUSTERED INDEX'; avg_fragmentation_in_percent := f; page_count := pc;
    RETURN NEXT;
  END LOOP;
END $$;

-- INFORMATION_SCHEMA of the current database, and of a named one (tables_of, columns_of).
CREATE OR REPLACE FUNCTION tds_is.tables_of(db text) RETURNS TABLE (table_catalog tds.citext, table_schema tds.citext, table_name tds.citext, table_type text)
LANGUAGE sql STABLE AS $$
  SELECT tds.nm('', n.nspname, '', n.nspname)::tds.citext, 'dbo'::tds.citext, tds.nm(n.nspname, c.relname, '', c.relname)::tds.citext,
         CASE c.relkind WHEN 'v' THEN 'VIEW' ELSE 'BASE TABLE' END
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
  WHERE n.nspname = lower(db) AND c.relkind IN ('r', 'p', 'v') $$;
CREATE OR REPLACE VIEW tds_is.tables AS SELECT * FROM tds_is.tables_of(current_schema());

CREATE OR REPLACE FUNCTION tds_is.columns_of(db text) RETURNS TABLE (table_catalog tds.citext, table_schema tds.citext, table_name tds.citext,
  column_name tds.citext, ordinal_position int, column_default text, is_nullable text, data_type text, character_maximum_length int,
  character_octet_length int, numeric_precision smallint, numeric_scale int, datetime_precision smallint)
LANGUAGE sql STABLE AS $$
  SELECT tds.nm('', n.nspname, '', n.nspname)::tds.citext, 'dbo'::tds.citext, coalesce(nt.name, c.relname)::tds.citext,
         coalesce(nc.name, a.attname)::tds.citext, a.attnum::int, pg_get_expr(d.adbin, d.adrelid),
         CASE WHEN a.attnotnull THEN 'NO' ELSE 'YES' END, tds.typename(a.atttypid), tds.charlen(a.atttypid, a.atttypmod),
         tds.charlen(a.atttypid, a.atttypmod) * 2,
         CASE WHEN a.atttypid IN (20, 21, 23, 700, 701, 1700) THEN tds.prec(a.atttypid, a.atttypmod)::smallint END,
         CASE WHEN a.atttypid IN (20, 21, 23, 1700) THEN tds.scale(a.atttypid, a.atttypmod) END,
         CASE WHEN a.atttypid = 1114 THEN 3::smallint END
  FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace
  LEFT JOIN pg_attrdef d ON d.adrelid = a.attrelid AND d.adnum = a.attnum
  -- the spellings joined rather than looked up per row (tds.nm): a column check runs in 3 ms, not 15
  LEFT JOIN tds.names nt ON nt.sch = n.nspname AND nt.tbl = c.relname AND nt.col = ''
  LEFT JOIN tds.names nc ON nc.sch = n.nspname AND nc.tbl = c.relname AND nc.col = a.attname
  WHERE n.nspname = lower(db) AND a.attnum > 0 AND NOT a.attisdropped AND c.relkind IN ('r', 'p', 'v') $$;
CREATE OR REPLACE VIEW tds_is.columns AS SELECT * FROM tds_is.columns_of(current_schema());

CREATE OR REPLACE FUNCTION tds_is.routines_of(db text) RETURNS TABLE (specific_name tds.citext, routine_catalog tds.citext, routine_schema tds.citext,
  routine_name tds.citext, routine_type text)
LANGUAGE sql STABLE AS $$
  SELECT tds.nm(n.nspname, p.proname, '', p.proname)::tds.citext, tds.nm('', n.nspname, '', n.nspname)::tds.citext, 'dbo'::tds.citext,
         tds.nm(n.nspname, p.proname, '', p.proname)::tds.citext, CASE p.prokind WHEN 'p' THEN 'PROCEDURE' ELSE 'FUNCTION' END
  FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace WHERE n.nspname = lower(db) $$;
CREATE OR REPLACE VIEW tds_is.routines AS SELECT * FROM tds_is.routines_of(current_schema());

CREATE OR REPLACE FUNCTION tds.getdate() RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT localtimestamp(3)::timestamp $$;
CREATE OR REPLACE FUNCTION tds.getutcdate() RETURNS timestamp LANGUAGE sql STABLE AS $$ SELECT (now() AT TIME ZONE 'utc')::timestamp(3) $$;
CREATE OR REPLACE FUNCTION tds.logb(x double precision, b double precision) RETURNS double precision LANGUAGE sql IMMUTABLE AS $$ SELECT ln(x) / ln(b) $$;
CREATE OR REPLACE FUNCTION tds.iif(c boolean, a anycompatible, b anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN c THEN a ELSE b END $$;

-- datetime + n and datetime - n count days in T-SQL.
CREATE OR REPLACE FUNCTION tds.ts_plus_days(d timestamp, n double precision) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT d + n * interval '1 day' $$;
CREATE OR REPLACE FUNCTION tds.ts_minus_days(d timestamp, n double precision) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT d - n * interval '1 day' $$;
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_operator o JOIN pg_namespace n ON n.oid = o.oprnamespace WHERE n.nspname = 'tds' AND o.oprname = '+' AND o.oprleft = 'timestamp'::regtype) THEN
    CREATE OPERATOR tds.+ (LEFTARG = timestamp, RIGHTARG = double precision, FUNCTION = tds.ts_plus_days);
    CREATE OPERATOR tds.- (LEFTARG = timestamp, RIGHTARG = double precision, FUNCTION = tds.ts_minus_days);
  END IF;
END $$;
