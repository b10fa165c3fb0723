-- Schema of the traffic-sign database (modules HMapVerkDB / HMapVerkDB2), database "hmap_verkehr".
-- Loaded by db/start-postgres.sh; every statement can run again on an existing database.
--
-- Point objects of the drawing (block references):
--   verk_mast         mounting points (Befestigung/Mast), own ID = block attribute MAST_ID
--   verk_betrachtung  views (Betrachtung), own ID = MASTSICHT_ID, parent mast = MAST_ID
--   verk_vz           traffic signs (Verkehrszeichen), own ID = DB_ID, parents = MASTSICHT_ID, MAST_ID
--   verk_attribut     the attributes (tag, text, position) of those blocks
-- Road markings:
--   verk_bm           one row per marking part (group = the marking's key in the drawing)
-- Checks:
--   verk_layer_filter block name pattern (SQL LIKE) -> layer the block belongs on
-- A row with end_date set is historic: queries leave it out from that day on.

SET client_min_messages = warning;

CREATE SEQUENCE IF NOT EXISTS verk_id_seq;

CREATE TABLE IF NOT EXISTS verk_mast (
    vs_id        text PRIMARY KEY,
    vs_geom2d_x  double precision NOT NULL,
    vs_geom2d_y  double precision NOT NULL,
    block_name   text NOT NULL,
    layer_name   text NOT NULL DEFAULT '0',
    rotation     double precision NOT NULL DEFAULT 0,
    scale        double precision NOT NULL DEFAULT 1,
    end_date     date,
    changed_by   text NOT NULL DEFAULT current_user,
    changed_at   timestamp NOT NULL DEFAULT now()
);

CREATE TABLE IF NOT EXISTS verk_betrachtung (
    bt_id        text PRIMARY KEY,
    vs_id        text,
    bt_geom2d_x  double precision NOT NULL,
    bt_geom2d_y  double precision NOT NULL,
    block_name   text NOT NULL,
    layer_name   text NOT NULL DEFAULT '0',
    rotation     double precision NOT NULL DEFAULT 0,
    scale        double precision NOT NULL DEFAULT 1,
    end_date     date,
    changed_by   text NOT NULL DEFAULT current_user,
    changed_at   timestamp NOT NULL DEFAULT now()
);

CREATE TABLE IF NOT EXISTS verk_vz (
    vz_id        text PRIMARY KEY,
    bt_id        text,
    vs_id        text,
    vz_geom2d_x  double precision NOT NULL,
    vz_geom2d_y  double precision NOT NULL,
    block_name   text NOT NULL,
    layer_name   text NOT NULL DEFAULT '0',
    rotation     double precision NOT NULL DEFAULT 0,
    scale        double precision NOT NULL DEFAULT 1,
    end_date     date,
    changed_by   text NOT NULL DEFAULT current_user,
    changed_at   timestamp NOT NULL DEFAULT now()
);

CREATE TABLE IF NOT EXISTS verk_attribut (
    obj_kind     text NOT NULL,          -- MAST, BETRACHTUNG or VZ
    obj_id       text NOT NULL,
    tag          text NOT NULL,
    text_value   text NOT NULL DEFAULT '',
    pos_x        double precision,
    pos_y        double precision,
    PRIMARY KEY (obj_kind, obj_id, tag)
);

CREATE TABLE IF NOT EXISTS verk_bm (
    bm_id        bigserial PRIMARY KEY,
    group_id     text NOT NULL,          -- key of the marking in the drawing
    bm_kind      text NOT NULL,          -- POINT (block) or the kind of the marking line/area
    type_id      text NOT NULL DEFAULT '',
    block_name   text NOT NULL DEFAULT '',
    layer_name   text NOT NULL DEFAULT '0',
    geom_x       double precision,       -- insertion point or first vertex
    geom_y       double precision,
    rotation     double precision NOT NULL DEFAULT 0,
    vertices     text NOT NULL DEFAULT '', -- "x y;x y;..." of a line or area part
    changed_by   text NOT NULL DEFAULT current_user,
    changed_at   timestamp NOT NULL DEFAULT now()
);
CREATE INDEX IF NOT EXISTS verk_bm_group ON verk_bm (group_id);

CREATE TABLE IF NOT EXISTS verk_layer_filter (
    block_pattern text PRIMARY KEY,
    layer_name    text NOT NULL
);
INSERT INTO verk_layer_filter (block_pattern, layer_name) VALUES
    ('AL\_AL\_MAST%', 'VT_MAST'),
    ('VT\_VZ\_MASTSICHT%', 'VT_BETRACHTUNG'),
    ('VT\_VZ\_%', 'VT_VZ')
ON CONFLICT (block_pattern) DO NOTHING;
