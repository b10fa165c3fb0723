-- VALIS schema: the tables that the VALIS interface of the plug-in reads and writes, in their
-- plainest working form. Load it after stubs/Oracle/oracle_compat.sql (SDO_GEOMETRY type) into the
-- database that stands for the Oracle SID (db/start-postgres.sh: database "valis").
-- Names are unquoted, so they match the program's unquoted Oracle names; "USER", "DATE" and
-- "MODE" are the columns the program quotes. Oracle NUMBER columns are integer / bigint / double
-- precision as the program reads them, VARRAY_LONG columns integer[], DATE columns timestamp(0).
-- Tables of version <ID> are named V_<ID>_<CLASS>; this script creates version 1.

-- The VALIS databases (versions) to choose from (setting VALIS_SQL_DbTablesQueryUser: ID, NAME).
CREATE TABLE IF NOT EXISTS v_datenbank (
  id   integer PRIMARY KEY,
  name varchar(100) NOT NULL
);

-- Object types of version 1 (V_<ID>_OBJEKTTYP) and their fields (V_<ID>_OBJEKTTYPFELD).
CREATE TABLE IF NOT EXISTS v_1_objekttyp (
  id              integer PRIMARY KEY,
  name            varchar(30) NOT NULL,
  lage            integer NOT NULL DEFAULT 0,
  version         integer NOT NULL DEFAULT 1,
  user_erstellt   integer NOT NULL DEFAULT 0,
  datum_erstellt  timestamp(0) NOT NULL DEFAULT now(),
  user_geaendert  integer NOT NULL DEFAULT 0,
  datum_geaendert timestamp(0) NOT NULL DEFAULT now(),
  laenge          integer NOT NULL DEFAULT 0,
  feld_anz        integer NOT NULL DEFAULT 0,
  index_anz       integer NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS v_1_objekttypfeld (
  nummer    integer NOT NULL,
  objtyp_id integer NOT NULL REFERENCES v_1_objekttyp (id),
  name      varchar(30) NOT NULL,
  msk       varchar(60),
  typ       integer NOT NULL DEFAULT 0,
  wert      varchar(250),
  col       integer NOT NULL DEFAULT 0,
  "row"     integer NOT NULL DEFAULT 0,
  PRIMARY KEY (objtyp_id, nummer)
);

-- GIS tables (they have LAYER): PUNKT, GRAFIK (lines), FLAECHE, BESCH (labels), SYMBOL.
-- Columns common to all of them (HMapValis_GisPoint.getSqlInsertString_FIELDS):
--   SDO, ID, LAYER, PROJEKTION, VERSION, PLAN, "USER", "DATE", LAST_USER, LAST_UPDATE,
--   PUBL_USER1, PUBL_DATE1, PUBL_ID1, PUBL_USER2, PUBL_DATE2, PUBL_ID2, OBJ_REF, REF, DEL_STATUS
CREATE TABLE IF NOT EXISTS v_1_punkt (
  sdo sdo_geometry, id bigint PRIMARY KEY, layer integer NOT NULL DEFAULT 0,
  projektion integer DEFAULT 3, version integer DEFAULT 4, plan integer DEFAULT 0,
  "user" integer DEFAULT 0, "date" timestamp(0), last_user integer DEFAULT 0, last_update timestamp(0),
  publ_user1 integer DEFAULT 0, publ_date1 timestamp(0) DEFAULT '1970-01-01', publ_id1 integer[],
  publ_user2 integer DEFAULT 0, publ_date2 timestamp(0) DEFAULT '1970-01-01', publ_id2 integer[],
  obj_ref integer DEFAULT 0, ref integer DEFAULT 0, del_status integer DEFAULT 0,
  code varchar(30), "mode" integer DEFAULT 0,
  x double precision, y double precision, z double precision,
  xn double precision, yn double precision, rn double precision,
  xh double precision, yh double precision, rh double precision,
  nr varchar(30)
);

CREATE TABLE IF NOT EXISTS v_1_grafik (
  sdo sdo_geometry, id bigint PRIMARY KEY, layer integer NOT NULL DEFAULT 0,
  projektion integer DEFAULT 3, version integer DEFAULT 4, plan integer DEFAULT 0,
  "user" integer DEFAULT 0, "date" timestamp(0), last_user integer DEFAULT 0, last_update timestamp(0),
  publ_user1 integer DEFAULT 0, publ_date1 timestamp(0) DEFAULT '1970-01-01', publ_id1 integer[],
  publ_user2 integer DEFAULT 0, publ_date2 timestamp(0) DEFAULT '1970-01-01', publ_id2 integer[],
  obj_ref integer DEFAULT 0, ref integer DEFAULT 0, del_status integer DEFAULT 0,
  code varchar(30), punkt_id integer[], breite double precision
);
-- BREITE (line width of the display representation): also added to a table made before it.
ALTER TABLE v_1_grafik ADD COLUMN IF NOT EXISTS breite double precision;

CREATE TABLE IF NOT EXISTS v_1_flaeche (
  sdo sdo_geometry, id bigint PRIMARY KEY, layer integer NOT NULL DEFAULT 0,
  projektion integer DEFAULT 3, version integer DEFAULT 4, plan integer DEFAULT 0,
  "user" integer DEFAULT 0, "date" timestamp(0), last_user integer DEFAULT 0, last_update timestamp(0),
  publ_user1 integer DEFAULT 0, publ_date1 timestamp(0) DEFAULT '1970-01-01', publ_id1 integer[],
  publ_user2 integer DEFAULT 0, publ_date2 timestamp(0) DEFAULT '1970-01-01', publ_id2 integer[],
  obj_ref integer DEFAULT 0, ref integer DEFAULT 0, del_status integer DEFAULT 0,
  code varchar(30), verb_id integer[], insel_id integer[]
);

CREATE TABLE IF NOT EXISTS v_1_besch (
  sdo sdo_geometry, id bigint PRIMARY KEY, layer integer NOT NULL DEFAULT 0,
  projektion integer DEFAULT 3, version integer DEFAULT 4, plan integer DEFAULT 0,
  "user" integer DEFAULT 0, "date" timestamp(0), last_user integer DEFAULT 0, last_update timestamp(0),
  publ_user1 integer DEFAULT 0, publ_date1 timestamp(0) DEFAULT '1970-01-01', publ_id1 integer[],
  publ_user2 integer DEFAULT 0, publ_date2 timestamp(0) DEFAULT '1970-01-01', publ_id2 integer[],
  obj_ref integer DEFAULT 0, ref integer DEFAULT 0, del_status integer DEFAULT 0,
  code varchar(30), text varchar(250),
  x double precision, y double precision, rot double precision DEFAULT 0,
  hjust integer DEFAULT 0, vjust integer DEFAULT 0,
  xoffset double precision DEFAULT 0, yoffset double precision DEFAULT 0,
  path integer DEFAULT 0, gap double precision DEFAULT 0, linespace double precision DEFAULT 0,
  linepath integer DEFAULT 0, dastart integer DEFAULT 0, darst_art integer DEFAULT 0
);

CREATE TABLE IF NOT EXISTS v_1_symbol (
  sdo sdo_geometry, id bigint PRIMARY KEY, layer integer NOT NULL DEFAULT 0,
  projektion integer DEFAULT 3, version integer DEFAULT 4, plan integer DEFAULT 0,
  "user" integer DEFAULT 0, "date" timestamp(0), last_user integer DEFAULT 0, last_update timestamp(0),
  publ_user1 integer DEFAULT 0, publ_date1 timestamp(0) DEFAULT '1970-01-01', publ_id1 integer[],
  publ_user2 integer DEFAULT 0, publ_date2 timestamp(0) DEFAULT '1970-01-01', publ_id2 integer[],
  obj_ref integer DEFAULT 0, ref integer DEFAULT 0, del_status integer DEFAULT 0,
  code varchar(30), x double precision, y double precision, z double precision,
  marker_rot double precision DEFAULT 0
);

-- An object table (it has OBJ_TYPE, no LAYER): objects of a type of V_1_OBJEKTTYP whose geometry
-- is the GIS segments listed in SEGMENT_ID, of the geometry kinds in SEGMENT_TYPE (same order).
CREATE TABLE IF NOT EXISTS v_1_leitung (
  sdo sdo_geometry, id bigint PRIMARY KEY, obj_type integer NOT NULL REFERENCES v_1_objekttyp (id),
  segment_id integer[], segment_type integer[],
  code varchar(30), text varchar(250), marker_rot double precision DEFAULT 0,
  "user" integer DEFAULT 0, "date" timestamp(0),
  publ_user1 integer DEFAULT 0, publ_date1 timestamp(0) DEFAULT '1970-01-01',
  publ_user2 integer DEFAULT 0, publ_date2 timestamp(0) DEFAULT '1970-01-01'
);

INSERT INTO v_datenbank (id, name) VALUES (0, 'VALIS-DATENBANK'), (1, 'VALIS') ON CONFLICT (id) DO NOTHING;
