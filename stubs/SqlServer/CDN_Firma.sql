-- Sample company database of Optima for the SQL Server stand-in: rate types, currencies,
-- contractors, categories, payment forms and the VAT registers with their elements.
CREATE TABLE CDN.WalKursy (WKu_WKuID int IDENTITY(1,1) NOT NULL, WKu_Symbol nvarchar(10), WKu_Nazwa nvarchar(50), WKu_NieAktywny int);
INSERT INTO CDN.WalKursy (WKu_Symbol, WKu_Nazwa, WKu_NieAktywny) VALUES (N'NBP', N'Kurs średni NBP', 0);
INSERT INTO CDN.WalKursy (WKu_Symbol, WKu_Nazwa, WKu_NieAktywny) VALUES (N'WŁASNY', N'Kurs własny', 0);
INSERT INTO CDN.WalKursy (WKu_Symbol, WKu_Nazwa, WKu_NieAktywny) VALUES (N'STARY', N'Kurs archiwalny', 1);
INSERT INTO CDN.WalKursy (WKu_Symbol, WKu_Nazwa, WKu_NieAktywny) VALUES (N'<-->', N'Kurs ręczny', 0);
INSERT INTO CDN.WalKursy (WKu_Symbol, WKu_Nazwa, WKu_NieAktywny) VALUES (N'<NIE>', N'Nie dotyczy', 0);

CREATE TABLE CDN.Waluty (WNa_WNaID int IDENTITY(1,1) NOT NULL, WNa_Symbol nvarchar(5), WNa_Nazwa nvarchar(30));
INSERT INTO CDN.Waluty (WNa_Symbol, WNa_Nazwa) VALUES (N'PLN', N'złoty polski');
INSERT INTO CDN.Waluty (WNa_Symbol, WNa_Nazwa) VALUES (N'EUR', N'euro');

CREATE TABLE CDN.Kontrahenci (Knt_KntId int IDENTITY(1,1) NOT NULL, Knt_Kod nvarchar(20) NOT NULL UNIQUE, Knt_Nip nvarchar(20),
    Knt_Finalny int, Knt_Nazwa1 nvarchar(50), Knt_Nazwa2 nvarchar(50), Knt_Nazwa3 nvarchar(50), Knt_Ulica nvarchar(50),
    Knt_KodPocztowy nvarchar(10), Knt_Miasto nvarchar(30), Knt_Kraj nvarchar(30));
INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nip, Knt_Finalny, Knt_Nazwa1, Knt_Nazwa2, Knt_Nazwa3, Knt_Ulica, Knt_KodPocztowy, Knt_Miasto, Knt_Kraj)
    VALUES (N'!NIEOKREŚLONY!', N'', 0, N'', N'', N'', N'', N'', N'', N'');
INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nip, Knt_Finalny, Knt_Nazwa1, Knt_Nazwa2, Knt_Nazwa3, Knt_Ulica, Knt_KodPocztowy, Knt_Miasto, Knt_Kraj)
    VALUES (N'ALFA', N'5260250995', 0, N'Alfa Sp. z o.o.', N'', N'', N'ul. Polna 1', N'00-001', N'Warszawa', N'Polska');
INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nip, Knt_Finalny, Knt_Nazwa1, Knt_Nazwa2, Knt_Nazwa3, Knt_Ulica, Knt_KodPocztowy, Knt_Miasto, Knt_Kraj)
    VALUES (N'BETA SA', N'1130201312', 0, N'Beta S.A.', N'', N'', N'ul. Długa 5', N'30-001', N'Kraków', N'Polska');
INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nip, Knt_Finalny, Knt_Nazwa1, Knt_Nazwa2, Knt_Nazwa3, Knt_Ulica, Knt_KodPocztowy, Knt_Miasto, Knt_Kraj)
    VALUES (N'EUROTRADE', N'DE123456789', 0, N'Eurotrade GmbH', N'', N'', N'Hauptstraße 3', N'10115', N'Berlin', N'Niemcy');

CREATE TABLE CDN.Kategorie (Kat_KatID int IDENTITY(1,1) NOT NULL, Kat_KodOgolny nvarchar(20), Kat_KodSzczegol nvarchar(20), Kat_Opis nvarchar(50));
INSERT INTO CDN.Kategorie (Kat_KodOgolny, Kat_KodSzczegol, Kat_Opis) VALUES (N'700', N'700-1', N'Sprzedaż usług');
INSERT INTO CDN.Kategorie (Kat_KodOgolny, Kat_KodSzczegol, Kat_Opis) VALUES (N'700', N'700-2', N'Sprzedaż eksportowa');
INSERT INTO CDN.Kategorie (Kat_KodOgolny, Kat_KodSzczegol, Kat_Opis) VALUES (N'700-3', N'', N'Dostawy WDT');
INSERT INTO CDN.Kategorie (Kat_KodOgolny, Kat_KodSzczegol, Kat_Opis) VALUES (N'701', N'701-1', N'Sprzedaż towarów');
INSERT INTO CDN.Kategorie (Kat_KodOgolny, Kat_KodSzczegol, Kat_Opis) VALUES (N'701', N'701-2', N'Zakup towarów');

CREATE TABLE CDN.FormyPlatnosci (FPl_FPlId int IDENTITY(1,1) NOT NULL, FPl_Nazwa nvarchar(20));
INSERT INTO CDN.FormyPlatnosci (FPl_Nazwa) VALUES (N'gotówka');
INSERT INTO CDN.FormyPlatnosci (FPl_Nazwa) VALUES (N'przelew');

CREATE TABLE CDN.VatNag (VaN_VaNID int IDENTITY(1,1) NOT NULL, VaN_Lp int, VaN_JPK_FA int, VaN_Dokument nvarchar(30), VaN_Typ int,
    VaN_Rejestr nvarchar(20), VaN_Podmiot int, VaN_NipE nvarchar(20), VaN_FormaPlatnosci int, VaN_Termin datetime,
    VaN_DataZap datetime, VaN_DataOpe datetime, VaN_DataWys datetime, VaN_Export int, VaN_Waluta int, VaN_WalutaDoVAT int,
    VaN_TypKursuWaluty int, VaN_TypKursuWalutyDoVAT int, VaN_DataKur datetime, VaN_KursL float, VaN_Kategoria int,
    VaN_KategoriaOpis nvarchar(50), VaN_KursDoKsiegowania int, VaN_Korekta int, VaN_KorektaDo nvarchar(30));

CREATE TABLE CDN.VatTab (VaT_VaTID int IDENTITY(1,1) NOT NULL, VaT_VaNID int, VaT_Kategoria int, VaT_Kategoria2 int, VaT_Stawka float,
    VaT_Flaga int, VaT_Odliczenia int, VaT_RodzajZakupu int, VaT_Netto float, VaT_VAT float, VaT_NettoSys float,
    VaT_NettoSysDoVAT float, VaT_VATSys float, VaT_VATSysDoVAT float);
