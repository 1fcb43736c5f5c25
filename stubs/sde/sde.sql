-- Stand-in for the SDE geodatabase: schema webgen with the region layer and the two hydro layers,
-- the two reader roles, and a small made-up sample (the boxes and names are not real HUC-2
-- regions or GNIS features). Region 05 has more than 10 points, region 01 has no lines, and one
-- line crosses from region 05 into region 02; a point and a line lie outside every region, and a
-- point in region 01 has no county.
CREATE EXTENSION postgis;
CREATE SCHEMA webgen;
CREATE ROLE region_reader LOGIN;
CREATE ROLE gnis_reader LOGIN;
GRANT USAGE ON SCHEMA webgen TO region_reader, gnis_reader;

CREATE TABLE webgen.region (
    objectid integer PRIMARY KEY,
    huc_2 varchar(2) NOT NULL,
    hu_2_name varchar(100) NOT NULL,
    shape geometry(MultiPolygon, 4269)
);

CREATE TABLE webgen.hydro_point_sde (
    objectid integer PRIMARY KEY,
    feature_id integer,
    feature_name varchar(100),
    feature_class varchar(25),
    state_alpha varchar(2),
    county_name varchar(50),
    latitude double precision,
    longitude double precision,
    nhd_feature_types varchar(50),
    build_date date,
    shape geometry(Point, 4269)
);

CREATE TABLE webgen.hydro_line_sde (
    objectid integer PRIMARY KEY,
    feature_id integer,
    feature_name varchar(100),
    feature_class varchar(25),
    state_alpha varchar(2),
    county_name varchar(50),
    mouth_lat double precision,
    mouth_long double precision,
    source_lat double precision,
    source_long double precision,
    sequence smallint,
    build_date date,
    shape geometry(LineString, 4269),
    "shape.len" double precision GENERATED ALWAYS AS (ST_Length(shape)) STORED,
    "line.len" double precision GENERATED ALWAYS AS (ST_Length(shape)) STORED
);

GRANT SELECT ON webgen.region TO region_reader;
GRANT SELECT ON webgen.hydro_point_sde, webgen.hydro_line_sde TO gnis_reader;

INSERT INTO webgen.region VALUES
    (1, '05', 'Ohio', ST_Multi(ST_MakeEnvelope(-89, 36, -80, 42, 4269))),
    (2, '01', 'New England', ST_Multi(ST_MakeEnvelope(-73, 41, -67, 47, 4269))),
    (3, '02', 'Mid Atlantic', ST_Multi(ST_MakeEnvelope(-80, 37, -73, 41, 4269)));

INSERT INTO webgen.hydro_point_sde
SELECT n, 1000 + n, 'Maple Spring ' || n, 'Spring', 'OH', 'Franklin', 39, -88 + 0.5 * n, 'SpringSeep', DATE '2026-01-15',
       ST_SetSRID(ST_MakePoint(-88 + 0.5 * n, 39), 4269)
FROM generate_series(1, 12) AS n;

INSERT INTO webgen.hydro_point_sde VALUES
    (13, 1013, 'Birch Pond', 'Lake', 'MA', 'Worcester', 42.5, -71.5, 'LakePond', DATE '2026-01-15', ST_SetSRID(ST_MakePoint(-71.5, 42.5), 4269)),
    (14, 1014, 'Heron Lake', 'Lake', 'ME', NULL, 44, -70, NULL, DATE '2026-01-15', ST_SetSRID(ST_MakePoint(-70, 44), 4269)),
    (15, 1015, 'Cedar Falls', 'Falls', 'MD', 'Howard', 39, -76, 'Waterfall', DATE '2026-01-15', ST_SetSRID(ST_MakePoint(-76, 39), 4269)),
    (16, 1016, 'Dry Spring', 'Spring', 'TX', 'Brewster', 30, -100, 'SpringSeep', DATE '2026-01-15', ST_SetSRID(ST_MakePoint(-100, 30), 4269));

INSERT INTO webgen.hydro_line_sde VALUES
    (1, 2001, 'Miller Creek', 'Stream', 'IN', 'Greene', 38.5, -85, 38, -86, 1, DATE '2026-01-15', ST_GeomFromText('LINESTRING(-86 38, -85 38.5)', 4269)),
    (2, 2002, 'Stone Branch', 'Stream', 'OH', 'Franklin', 40, -82, 40, -84, 1, DATE '2026-01-15', ST_GeomFromText('LINESTRING(-84 40, -83 40.5, -82 40)', 4269)),
    (3, 2003, 'Border River', 'Stream', 'PA', 'Greene', 39, -79, 39, -81, 2, DATE '2026-01-15', ST_GeomFromText('LINESTRING(-81 39, -79 39)', 4269)),
    (4, 2004, 'Tidewater Creek', 'Stream', 'MD', 'Talbot', 38.5, -75, 38, -76, 1, DATE '2026-01-15', ST_GeomFromText('LINESTRING(-76 38, -75 38.5)', 4269)),
    (5, 2005, 'Desert Wash', 'Arroyo', 'NM', 'Otero', 33, -104, 33, -105, 1, DATE '2026-01-15', ST_GeomFromText('LINESTRING(-105 33, -104 33)', 4269));
