-- Schema and data of the database klbasekt, the shared database that KWSETUP restores and
-- renames klkyo. The dump klbasekt beside this file was made from it:
--   createdb -T template0 -E UTF8 --locale=C klbasekt; psql -d klbasekt -f klbasekt.sql
--   pg_dump -Fc -f klbasekt klbasekt
-- The role kokuho (CRTROLE.sql) must exist.

-- One row a login of an insurer.
CREATE TABLE kluser (
    id varchar(10) PRIMARY KEY,
    name varchar(40) NOT NULL,
    pass varchar(20) NOT NULL,
    tcd integer NOT NULL,
    hcd integer NOT NULL,
    klgetu char(1), klnen char(1), klhen char(1), kljis char(1), kljit char(1),
    klbet1 char(1), klbet2 char(1), chtuika char(1), chkiban char(1), chjigyo char(1),
    chhen char(1), ken char(1), gap char(1), nofu char(1), titan char(1), gyomu char(1),
    ibun char(1), opt1 char(1), opt2 char(1), opt3 char(1),
    cdate timestamp, udate timestamp,
    chmis char(1), opt4 char(1), opt5 char(1), chsan char(1)
);

-- The fiscal years that each function works on; the row recseq = 1 is the one in use.
CREATE TABLE klnendo (
    recseq integer PRIMARY KEY,
    klgetu integer, klnen integer, klhen integer, kljis integer, kljit integer,
    klbet1 integer, klbet2 integer, chtuika integer, chkiban integer, chjigyo integer,
    chhen integer, nofu integer, titan integer, gyomu integer, ibun integer,
    opt1 integer, opt2 integer, opt3 integer, chmis integer
);
INSERT INTO klnendo VALUES (1, 9999, 0, 0, 0, 0, 9999, 0, 2009, 0, 0, 0, 0, 9999, 9999, 9999, 0, 0, 0, 0);

GRANT SELECT, INSERT, UPDATE, DELETE ON kluser, klnendo TO kokuho;
