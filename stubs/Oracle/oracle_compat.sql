-- Stand-in for the Oracle server objects that the VALIS SQL reads and calls: part of the
-- Oracle.DataAccess stand-in (stubs/Oracle), loaded into the PostgreSQL database that takes the
-- place of the Oracle SID. It creates the Oracle dictionary views (USER_TAB_COLUMNS,
-- ALL_TAB_COLUMNS, ALL_TABLES, ALL_INDEXES), DUAL, the Oracle Spatial types and constructors
-- (SDO_GEOMETRY, SDO_POINT_TYPE, SDO_ELEM_INFO_ARRAY, SDO_ORDINATE_ARRAY), SDO_FILTER as a real
-- bounding-box test, the VARRAY constructors, and the Oracle functions TO_DATE, TRUNC(date),
-- DECODE. Functions and views live in the schema "oracle", which the stand-in (and this database)
-- put before pg_catalog in the search path (after "public", where the tables and the composite types live).
-- Oracle names are upper case: the views report table and column names in upper case.

CREATE SCHEMA IF NOT EXISTS oracle;
CREATE SCHEMA IF NOT EXISTS mdsys;

DO $$BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_type t JOIN pg_namespace n ON n.oid = t.typnamespace
                 WHERE n.nspname = 'public' AND t.typname = 'sdo_point_type') THEN
    CREATE TYPE public.sdo_point_type AS (x numeric, y numeric, z numeric);
  END IF;
  IF NOT EXISTS (SELECT 1 FROM pg_type t JOIN pg_namespace n ON n.oid = t.typnamespace
                 WHERE n.nspname = 'public' AND t.typname = 'sdo_geometry') THEN
    CREATE TYPE public.sdo_geometry AS (sdo_gtype numeric, sdo_srid numeric, sdo_point public.sdo_point_type,
                                        sdo_elem_info numeric[], sdo_ordinates numeric[]);
  END IF;
END$$;

-- Constructors (Oracle calls a type's constructor by the type's name).
CREATE OR REPLACE FUNCTION oracle.sdo_point_type(x numeric, y numeric, z numeric)
  RETURNS public.sdo_point_type LANGUAGE sql IMMUTABLE AS $$ SELECT ROW(x, y, z)::public.sdo_point_type $$;
CREATE OR REPLACE FUNCTION mdsys.sdo_point_type(x numeric, y numeric, z numeric)
  RETURNS public.sdo_point_type LANGUAGE sql IMMUTABLE AS $$ SELECT ROW(x, y, z)::public.sdo_point_type $$;
CREATE OR REPLACE FUNCTION oracle.sdo_elem_info_array(VARIADIC v numeric[])
  RETURNS numeric[] LANGUAGE sql IMMUTABLE AS $$ SELECT v $$;
CREATE OR REPLACE FUNCTION oracle.sdo_ordinate_array(VARIADIC v numeric[])
  RETURNS numeric[] LANGUAGE sql IMMUTABLE AS $$ SELECT v $$;
CREATE OR REPLACE FUNCTION oracle.sdo_geometry(gtype numeric, srid numeric, pt public.sdo_point_type,
                                               elem_info numeric[], ordinates numeric[])
  RETURNS public.sdo_geometry LANGUAGE sql IMMUTABLE
  AS $$ SELECT ROW(gtype, srid, pt, elem_info, ordinates)::public.sdo_geometry $$;
CREATE OR REPLACE FUNCTION mdsys.sdo_geometry(gtype numeric, srid numeric, pt public.sdo_point_type,
                                              elem_info numeric[], ordinates numeric[])
  RETURNS public.sdo_geometry LANGUAGE sql IMMUTABLE
  AS $$ SELECT oracle.sdo_geometry(gtype, srid, pt, elem_info, ordinates) $$;

-- VARRAY constructors of the VALIS schema (VARRAY_LONG / VARRAY_DOUBLE columns are integer[] / float8[]).
CREATE OR REPLACE FUNCTION oracle.varray_long(VARIADIC v integer[])
  RETURNS integer[] LANGUAGE sql IMMUTABLE AS $$ SELECT v $$;
CREATE OR REPLACE FUNCTION oracle.varray_double(VARIADIC v double precision[])
  RETURNS double precision[] LANGUAGE sql IMMUTABLE AS $$ SELECT v $$;

-- Bounding box (xmin, ymin, xmax, ymax) of a geometry: the point, or every ordinate pair
-- (the dimension is the first digit of SDO_GTYPE, 2 when it is missing).
CREATE OR REPLACE FUNCTION oracle.sdo_mbr(g public.sdo_geometry)
  RETURNS numeric[] LANGUAGE plpgsql IMMUTABLE AS $$
DECLARE
  dim integer := COALESCE(NULLIF(trunc(g.sdo_gtype / 1000)::integer, 0), 2);
  xmin numeric; ymin numeric; xmax numeric; ymax numeric;
  i integer;
BEGIN
  IF g IS NULL THEN RETURN NULL; END IF;
  IF (g.sdo_point).x IS NOT NULL AND (g.sdo_point).y IS NOT NULL THEN
    xmin := (g.sdo_point).x; xmax := xmin; ymin := (g.sdo_point).y; ymax := ymin;
  END IF;
  IF g.sdo_ordinates IS NOT NULL THEN
    i := 1;
    WHILE i + 1 <= array_length(g.sdo_ordinates, 1) LOOP
      xmin := LEAST(xmin, g.sdo_ordinates[i]);     xmax := GREATEST(xmax, g.sdo_ordinates[i]);
      ymin := LEAST(ymin, g.sdo_ordinates[i + 1]); ymax := GREATEST(ymax, g.sdo_ordinates[i + 1]);
      i := i + dim;
    END LOOP;
  END IF;
  IF xmin IS NULL THEN RETURN NULL; END IF;
  RETURN ARRAY[xmin, ymin, xmax, ymax];
END$$;

-- SDO_FILTER: 'TRUE' when the bounding boxes of the two geometries overlap (touching counts), else 'FALSE'.
CREATE OR REPLACE FUNCTION oracle.sdo_filter(geom public.sdo_geometry, win public.sdo_geometry)
  RETURNS text LANGUAGE sql IMMUTABLE AS $$
  SELECT CASE WHEN a IS NULL OR b IS NULL THEN 'FALSE'
              WHEN a[1] <= b[3] AND b[1] <= a[3] AND a[2] <= b[4] AND b[2] <= a[4] THEN 'TRUE'
              ELSE 'FALSE' END
  FROM (SELECT oracle.sdo_mbr(geom) AS a, oracle.sdo_mbr(win) AS b) m $$;

-- Oracle DATE carries the time of day: TO_DATE gives a timestamp, TRUNC(date) cuts it to the day.
CREATE OR REPLACE FUNCTION oracle.to_date(s text, fmt text)
  RETURNS timestamp(0) LANGUAGE sql STABLE AS $$ SELECT pg_catalog.to_timestamp(s, fmt)::timestamp(0) $$;
CREATE OR REPLACE FUNCTION oracle.trunc(d timestamp)
  RETURNS timestamp(0) LANGUAGE sql IMMUTABLE AS $$ SELECT date_trunc('day', d)::timestamp(0) $$;
CREATE OR REPLACE FUNCTION oracle.trunc(d date)
  RETURNS timestamp(0) LANGUAGE sql IMMUTABLE AS $$ SELECT d::timestamp(0) $$;
CREATE OR REPLACE FUNCTION oracle.trunc(n numeric)
  RETURNS numeric LANGUAGE sql IMMUTABLE AS $$ SELECT pg_catalog.trunc(n) $$;

-- DECODE(expr, search, result, default) as used on numbers with text results.
CREATE OR REPLACE FUNCTION oracle.decode(e anyelement, s anyelement, r text, d text)
  RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN e IS NOT DISTINCT FROM s THEN r ELSE d END $$;

-- DUAL
CREATE OR REPLACE VIEW oracle.dual AS SELECT 'X'::varchar(1) AS dummy;

-- Dictionary views over the tables of the schema "public" (the VALIS tables).
CREATE OR REPLACE VIEW oracle.all_tables AS
  SELECT upper(current_user)::text AS owner, upper(c.relname)::text AS table_name
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
  WHERE c.relkind IN ('r', 'p') AND n.nspname = 'public';

CREATE OR REPLACE VIEW oracle.all_tab_columns AS
  SELECT upper(current_user)::text AS owner, upper(c.relname)::text AS table_name,
         upper(a.attname)::text AS column_name,
         CASE WHEN t.typname IN ('int2', 'int4', 'int8', 'numeric', 'float4', 'float8') THEN 'NUMBER'
              WHEN t.typname IN ('varchar', 'text', 'bpchar') THEN 'VARCHAR2'
              WHEN t.typname IN ('timestamp', 'date') THEN 'DATE'
              WHEN t.typname = '_int4' THEN 'VARRAY_LONG'
              WHEN t.typname = '_float8' THEN 'VARRAY_DOUBLE'
              ELSE upper(t.typname) END AS data_type,
         CASE WHEN a.attlen > 0 THEN a.attlen::integer
              WHEN a.atttypmod > 4 THEN (a.atttypmod - 4)::integer ELSE 4000 END AS data_length,
         a.attnum::integer AS column_id
  FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
       JOIN pg_attribute a ON a.attrelid = c.oid AND a.attnum > 0 AND NOT a.attisdropped
       JOIN pg_type t ON t.oid = a.atttypid
  WHERE c.relkind IN ('r', 'p') AND n.nspname = 'public';

CREATE OR REPLACE VIEW oracle.user_tab_columns AS
  SELECT table_name, column_name, data_type, data_length, column_id FROM oracle.all_tab_columns;

CREATE OR REPLACE VIEW oracle.all_indexes AS
  SELECT upper(current_user)::text AS owner, upper(i.relname)::text AS index_name,
         upper(c.relname)::text AS table_name,
         CASE WHEN x.indisvalid THEN 'VALID' ELSE 'UNUSABLE' END::text AS status
  FROM pg_index x JOIN pg_class i ON i.oid = x.indexrelid JOIN pg_class c ON c.oid = x.indrelid
       JOIN pg_namespace n ON n.oid = c.relnamespace
  WHERE n.nspname = 'public';

-- The Oracle objects come before pg_catalog for every new session of this database.
DO $$BEGIN
  EXECUTE format('ALTER DATABASE %I SET search_path = public, oracle, pg_catalog', current_database());
END$$;
