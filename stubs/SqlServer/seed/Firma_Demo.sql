-- Seed of the stand-in SQL Server: a company database of the ERP (schema cdn), with the tables
-- that the program's SQL reads and those that the ERP stand-in (stubs/CDN) writes.
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
CREATE SCHEMA cdn;
-- Attribute definitions. DeA_Format: 1 text, 2 number, 3 list, 4 date.
CREATE TABLE cdn.DefAtrybuty (DeA_DeAId serial PRIMARY KEY, DeA_Kod varchar(40) NOT NULL, DeA_Nazwa varchar(100), DeA_Format int NOT NULL, DeA_CzyPrzenosicNaDostawy int NOT NULL DEFAULT 0);
CREATE TABLE cdn.DefAtrElem (DAE_DAEId serial PRIMARY KEY, DAE_DeAId int NOT NULL, DAE_Wartosc varchar(100) NOT NULL);
CREATE TABLE cdn.TwrGrupy (TwG_GIDNumer int PRIMARY KEY, TwG_GIDTyp int NOT NULL, TwG_Kod varchar(40), TwG_Nazwa varchar(100));
CREATE TABLE cdn.Towary (Twr_TwrId serial PRIMARY KEY, Twr_Flaga int DEFAULT 0, Twr_Stawka numeric(5,2), Twr_Nazwa varchar(255), Twr_KodDostawcy varchar(40), Twr_NumerKat varchar(40), Twr_Kod varchar(50) NOT NULL, Twr_TwGGIDNumer int, Twr_EAN varchar(40), Twr_JM varchar(20));
CREATE TABLE cdn.TwrEan (TwE_TwEId serial PRIMARY KEY, TwE_TwrId int NOT NULL, TwE_EAN varchar(40), TwE_JM varchar(20));
CREATE TABLE cdn.TwrJMZ (TwJZ_TwJZId serial PRIMARY KEY, TwJZ_TwrId int NOT NULL, TwJZ_JM varchar(20), TwJZ_JMPrzelicznikL numeric(15,4), TwJZ_JMPrzelicznikM numeric(15,4));
CREATE TABLE cdn.Kontrahenci (KnT_KnTID serial PRIMARY KEY, KnT_Kod varchar(40), KnT_Nazwa1 varchar(100));
CREATE TABLE cdn.Magazyny (Mag_MagID serial PRIMARY KEY, Mag_Symbol varchar(20) NOT NULL, Mag_Nazwa varchar(100));
-- Documents: Trn_Typ 303 PW, 304 RW, 307 PZ; Trn_Bufor 1 = still in the buffer.
CREATE TABLE cdn.TraNag (Trn_TrNID serial PRIMARY KEY, Trn_Typ int NOT NULL, Trn_Rodzaj int, Trn_NumerNr int, Trn_NumerPelny varchar(50), Trn_DataDok timestamp, Trn_Bufor int NOT NULL DEFAULT 0, Trn_PodmiotID int, Trn_MagZrdId int);
CREATE TABLE cdn.TraElem (TrE_TrEID serial PRIMARY KEY, TrE_TrNId int NOT NULL, TrE_Lp int, TrE_TwrId int NOT NULL, TrE_TwrKod varchar(50), TrE_Ilosc numeric(15,4), TrE_JM varchar(20), TrE_Cena numeric(15,4));
-- Deliveries (stock lots) and the values of their features.
CREATE TABLE cdn.Dostawy (TsD_TrSIdDost serial PRIMARY KEY, TsD_TwrId int NOT NULL, TsD_MagId int, TsD_TrNId int, TsD_TrEId int, TsD_Ilosc numeric(15,4), TsD_Cena numeric(15,4), TsD_Data timestamp);
CREATE TABLE cdn.DostawyCechy (TDC_TDCId serial PRIMARY KEY, TDC_TrSIdDost int NOT NULL, TDC_DeAId int NOT NULL, TDC_Wartosc varchar(255));
-- What an issue element takes from which delivery.
CREATE TABLE cdn.TraSElem (TrS_TrSID serial PRIMARY KEY, TrS_TrEId int NOT NULL, TrS_TrSIdDost int NOT NULL, TrS_Ilosc numeric(15,4));
-- Attributes of document elements.
CREATE TABLE cdn.TraElemAtr (TEA_TEAId serial PRIMARY KEY, TEA_TrEId int NOT NULL, TEA_DeAId int NOT NULL, TEA_Wartosc varchar(255));

INSERT INTO cdn.DefAtrybuty (DeA_Kod, DeA_Nazwa, DeA_Format, DeA_CzyPrzenosicNaDostawy) VALUES
 ('LOT', 'Numer partii', 1, 1), ('TERMIN WAŻNOŚCI', 'Termin ważności', 4, 1), ('WERSJA', 'Wersja', 3, 0),
 ('DOSTAWA', 'Numer dostawy', 2, 0), ('NR.SERII', 'Numer serii', 1, 0);
INSERT INTO cdn.DefAtrElem (DAE_DeAId, DAE_Wartosc) VALUES (3, 'A'), (3, 'B'), (3, 'C');
INSERT INTO cdn.TwrGrupy VALUES (1, -16, 'GŁÓWNA', 'Grupa główna'), (2, -17, 'USŁUGI', 'Usługi');
INSERT INTO cdn.Towary (Twr_Stawka, Twr_Nazwa, Twr_KodDostawcy, Twr_NumerKat, Twr_Kod, Twr_TwGGIDNumer, Twr_EAN, Twr_JM) VALUES
 (23, 'Kawa ziarnista 1 kg', 'K-1', 'KAT-1', 'TOW1', 1, '5900000000011', 'szt'),
 (5, 'Herbata czarna', 'H-2', 'KAT-2', 'TOW2', 1, '', 'kg'),
 (8, 'Cukier biały', 'C-3', 'KAT-3', 'TOW3', 1, '', 'kg'),
 (5, 'Mleko 2%', 'M-4', 'KAT-4', 'MLEKO', 1, '5900000000042', 'szt');
INSERT INTO cdn.TwrEan (TwE_TwrId, TwE_EAN, TwE_JM) VALUES (1, '5900000000011', 'szt'), (4, '5900000000042', 'szt'), (4, '5900000000043', 'szt');
INSERT INTO cdn.TwrJMZ (TwJZ_TwrId, TwJZ_JM, TwJZ_JMPrzelicznikL, TwJZ_JMPrzelicznikM) VALUES (1, 'szt', 1, 1);
INSERT INTO cdn.Kontrahenci (KnT_Kod, KnT_Nazwa1) VALUES ('!NIEOKREŚLONY!', 'Nieokreślony'), ('HURT', 'Hurtownia Spożywcza');
INSERT INTO cdn.Magazyny (Mag_Symbol, Mag_Nazwa) VALUES ('MAGAZYN', 'Magazyn główny'), ('MAG2', 'Magazyn drugi');
INSERT INTO cdn.TraNag (Trn_Typ, Trn_Rodzaj, Trn_NumerNr, Trn_NumerPelny, Trn_DataDok, Trn_Bufor, Trn_PodmiotID, Trn_MagZrdId) VALUES
 (307, 307000, 1, 'PZ/1/2026', '2026-11-02', 0, 2, 1), (307, 307000, 2, 'PZ/2/2026', '2026-11-20', 0, 2, 1),
 (307, 307000, 3, 'PZ/3/2026', '2026-12-01', 1, 2, 2);
INSERT INTO cdn.TraElem (TrE_TrNId, TrE_Lp, TrE_TwrId, TrE_TwrKod, TrE_Ilosc, TrE_JM, TrE_Cena) VALUES
 (1, 1, 1, 'TOW1', 20, 'szt', 45.5), (1, 2, 2, 'TOW2', 10, 'kg', 30), (2, 1, 3, 'TOW3', 50, 'kg', 3.2), (3, 1, 1, 'TOW1', 5, 'szt', 46);
INSERT INTO cdn.Dostawy (TsD_TwrId, TsD_MagId, TsD_TrNId, TsD_TrEId, TsD_Ilosc, TsD_Cena, TsD_Data) VALUES
 (1, 1, 1, 1, 20, 45.5, '2026-11-02'), (2, 1, 1, 2, 10, 30, '2026-11-02'), (3, 1, 2, 3, 50, 3.2, '2026-11-20'), (1, 2, 3, 4, 5, 46, '2026-12-01');
INSERT INTO cdn.DostawyCechy (TDC_TrSIdDost, TDC_DeAId, TDC_Wartosc) VALUES (1, 1, 'L-001'), (1, 2, '2027-01-31'), (2, 1, 'L-002');
