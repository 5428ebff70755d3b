-- Seed of the stand-in SQL Server: the ERP's configuration database, listing the companies.
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
CREATE SCHEMA cdn;
CREATE TABLE cdn.Bazy (Baz_BazId serial PRIMARY KEY, Baz_Nazwa varchar(100) NOT NULL, Baz_NazwaBazy varchar(100) NOT NULL);
INSERT INTO cdn.Bazy (Baz_Nazwa, Baz_NazwaBazy) VALUES ('Firma Demo', 'Firma_Demo'), ('Druga Firma', 'Firma_Druga');
-- The library's stored parameters, per company, type and name.
CREATE TABLE JK_CFG_Parametry (Firma varchar(100) NOT NULL, Typ int NOT NULL, Nazwa varchar(200) NOT NULL, Wartosc text, PRIMARY KEY (Firma, Typ, Nazwa));
