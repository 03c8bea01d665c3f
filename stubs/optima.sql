-- Stand-in for the ERP's SQL Server database, on PostgreSQL: schema cdn with the tables and columns
-- that the program and the API stand-in use, isnull(), a sys.objects view and object_id() so that
-- the program's own queries run unchanged, and the dbo.JK_Dostepne_* functions in PostgreSQL's form.
-- Each table's first column is its id.
CREATE SCHEMA cdn;
CREATE SCHEMA dbo;
CREATE SCHEMA sys;

CREATE TABLE cdn.Towary (Twr_TwrId serial PRIMARY KEY, Twr_Kod varchar(40) NOT NULL, Twr_JM varchar(10) DEFAULT 'szt', Twr_Stawka numeric(5,2) DEFAULT 23, Twr_Flaga int DEFAULT 2, Twr_TwCNumer int DEFAULT 2);
CREATE TABLE cdn.TwrCeny (TwC_TwCID serial PRIMARY KEY, TwC_TwrID int NOT NULL, TwC_TwCNumer int NOT NULL, TwC_Wartosc numeric(15,2) NOT NULL);
CREATE TABLE cdn.Magazyny (Mag_MagId serial PRIMARY KEY, Mag_Symbol varchar(20) NOT NULL);
CREATE TABLE cdn.TwrIlosci (TwI_TwIId serial PRIMARY KEY, TwI_TwrId int NOT NULL, TwI_MagId int NOT NULL, TwI_Data date NOT NULL, TwI_Ilosc numeric(15,4) DEFAULT 0, TwI_Braki numeric(15,4) DEFAULT 0, TwI_Rezerwacje numeric(15,4) DEFAULT 0, TwI_Zamowienia numeric(15,4) DEFAULT 0);
CREATE TABLE cdn.DefAtrybuty (DeA_DeAId serial PRIMARY KEY, DeA_Kod varchar(40) NOT NULL);
CREATE TABLE cdn.TwrAtrybuty (TwA_TwAId serial PRIMARY KEY, TwA_TwrId int NOT NULL, TwA_DeAId int NOT NULL, TwA_WartoscTxt varchar(100));
CREATE TABLE cdn.Kontrahenci (Knt_KntId serial PRIMARY KEY, Knt_Kod varchar(40) NOT NULL, Knt_Nip varchar(20), Knt_Nazwa1 varchar(50), Knt_Nazwa2 varchar(50), Knt_Nazwa3 varchar(250), Knt_Telefon1 varchar(30), Knt_Miasto varchar(40), Knt_Ulica varchar(80), Knt_KodPocztowy varchar(10));
CREATE TABLE cdn.Kategorie (Kat_KatID serial PRIMARY KEY, Kat_KodOgolny varchar(40), Kat_KodSzczegol varchar(40));
CREATE TABLE cdn.FormyPlatnosci (FPl_FPlId serial PRIMARY KEY, FPl_Nazwa varchar(40) NOT NULL);
CREATE TABLE cdn.DefDokumenty (DDf_DDfID serial PRIMARY KEY, DDf_Symbol varchar(10) NOT NULL);
CREATE TABLE cdn.TraNag (TrN_TrNID serial PRIMARY KEY, TrN_TypDokumentu int, TrN_Rodzaj int, TrN_Bufor int DEFAULT 0, TrN_TypNB int, TrN_Fiskalna int DEFAULT 0, TrN_FiskalnaErr varchar(100), TrN_DekId int, TrN_NumerPelny varchar(30), TrN_NumerObcy varchar(40), TrN_Uwagi varchar(1024), TrN_Waluta varchar(3), TrN_DataDok timestamp, TrN_DataWys timestamp, TrN_DataKur timestamp, TrN_PodID int, TrN_FPlId int, TrN_KatID int, TrN_DDfId int);
CREATE TABLE cdn.TraElem (TrE_TrEID serial PRIMARY KEY, TrE_TrNId int NOT NULL, TrE_TwrId int NOT NULL, TrE_Cena0 numeric(15,2), TrE_CenaWWD numeric(15,2), TrE_Rabat numeric(5,2), TrE_Ilosc numeric(15,4), TrE_IloscJM numeric(15,4));

INSERT INTO cdn.Kontrahenci (Knt_Kod, Knt_Nazwa1) VALUES ('!NIEOKREŚLONY!', '!NIEOKREŚLONY!');
INSERT INTO cdn.Kategorie (Kat_KodOgolny, Kat_KodSzczegol) VALUES ('SPRZEDAŻ TOWARU', 'SPRZEDAŻ TOWARU'), ('ZAKUP TOWARU', 'ZAKUP TOWARU');
INSERT INTO cdn.FormyPlatnosci (FPl_Nazwa) VALUES ('gotówka'), ('przelew'), ('przedpłata'), ('pobranie/gotówka');
INSERT INTO cdn.DefDokumenty (DDf_Symbol) VALUES ('PA'), ('FS'), ('FZ'), ('RO'), ('ZI');

CREATE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';

CREATE VIEW sys.objects AS
  SELECT p.oid::int AS object_id, p.proname::text AS name, 'IF'::text AS type
  FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace WHERE n.nspname = 'dbo';

-- object_id(N'[dbo].[name]'): the function's id, or NULL.
CREATE FUNCTION object_id(text) RETURNS int LANGUAGE sql STABLE AS $$
  SELECT min(p.oid::int) FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace
  WHERE lower(n.nspname || '.' || p.proname) = lower(replace(replace($1, '[', ''), ']', ''))
$$;

-- For each item and warehouse, the TwrIlosci rows of the latest TwI_Data on or before d;
-- available = quantity less reservations.
CREATE TYPE dbo.JK_Stan AS (Twr_TwrId int, Mag_MagId int, Twr_Kod varchar, TwI_Dostepne numeric, TwI_Ilosc numeric, TwI_Braki numeric, TwI_Rezerwacje numeric, TwI_Zamowienia numeric, Mag_Symbol varchar);
CREATE FUNCTION dbo.JK_Dostepne(d varchar) RETURNS SETOF dbo.JK_Stan LANGUAGE sql STABLE AS $$
  SELECT t.Twr_TwrId, m.Mag_MagId, t.Twr_Kod, i.TwI_Ilosc - i.TwI_Rezerwacje, i.TwI_Ilosc, i.TwI_Braki, i.TwI_Rezerwacje, i.TwI_Zamowienia, m.Mag_Symbol
  FROM cdn.TwrIlosci i
  JOIN (SELECT TwI_TwrId, TwI_MagId, max(TwI_Data) AS ostdata FROM cdn.TwrIlosci WHERE TwI_Data <= d::date GROUP BY TwI_TwrId, TwI_MagId) o
    ON o.TwI_TwrId = i.TwI_TwrId AND o.TwI_MagId = i.TwI_MagId AND o.ostdata = i.TwI_Data
  JOIN cdn.Magazyny m ON m.Mag_MagId = i.TwI_MagId JOIN cdn.Towary t ON t.Twr_TwrId = i.TwI_TwrId
$$;
CREATE FUNCTION dbo.JK_Dostepne_MAG(d varchar, mag int) RETURNS SETOF dbo.JK_Stan LANGUAGE sql STABLE AS 'SELECT * FROM dbo.JK_Dostepne(d) WHERE Mag_MagId = mag';
CREATE FUNCTION dbo.JK_Dostepne_MAG_TWR(d varchar, mag int, twr int) RETURNS SETOF dbo.JK_Stan LANGUAGE sql STABLE AS 'SELECT * FROM dbo.JK_Dostepne(d) WHERE Mag_MagId = mag AND Twr_TwrId = twr';
CREATE FUNCTION dbo.JK_Dostepne_TWR(d varchar, twr int) RETURNS SETOF dbo.JK_Stan LANGUAGE sql STABLE AS 'SELECT * FROM dbo.JK_Dostepne(d) WHERE Twr_TwrId = twr';
CREATE FUNCTION dbo.JK_Dostepne_not_MAG(d varchar, mag int) RETURNS SETOF dbo.JK_Stan LANGUAGE sql STABLE AS 'SELECT * FROM dbo.JK_Dostepne(d) WHERE Mag_MagId <> mag';
CREATE FUNCTION dbo.JK_Dostepne_not_MAG_TWR(d varchar, mag int, twr int) RETURNS SETOF dbo.JK_Stan LANGUAGE sql STABLE AS 'SELECT * FROM dbo.JK_Dostepne(d) WHERE Mag_MagId <> mag AND Twr_TwrId = twr';
