-- Sample database of XL for the SQL Server stand-in: contractors, documents (2033 sales, 1521
-- purchase), their VAT lines and elements. Dates are day counts from 1800-12-28.
CREATE TABLE CDN.KntKarty (Knt_GIDNumer int NOT NULL PRIMARY KEY, Knt_Akronim nvarchar(20), Knt_Nip nvarchar(20),
    Knt_Nazwa1 nvarchar(50), Knt_Nazwa2 nvarchar(50), Knt_Nazwa3 nvarchar(50), Knt_Ulica nvarchar(50),
    Knt_KodP nvarchar(10), Knt_Miasto nvarchar(30), Knt_Kraj nvarchar(30));
INSERT INTO CDN.KntKarty VALUES (1, N'ALFA', N'5260250995', N'Alfa Sp. z o.o.', N'', N'', N'ul. Polna 1', N'00-001', N'Warszawa', N'Polska');
INSERT INTO CDN.KntKarty VALUES (2, N'BETA', N'1130201312', N'Beta S.A.', N'Oddział Kraków', N'', N'ul. Długa 5', N'30-001', N'Kraków', N'Polska');
INSERT INTO CDN.KntKarty VALUES (3, N'GAMMA', N'7792138679', N'Gamma Hurt', N'', N'', N'ul. Krótka 2', N'60-001', N'Poznań', N'Polska');
INSERT INTO CDN.KntKarty VALUES (4, N'DELTA', N'9512345670', N'Delta Usługi', N'', N'', N'ul. Nowa 9', N'80-001', N'Gdańsk', N'Polska');
INSERT INTO CDN.KntKarty VALUES (5, N'EUROTRADE', N'DE123456789', N'Eurotrade GmbH', N'', N'', N'Hauptstraße 3', N'10115', N'Berlin', N'Niemcy');

CREATE TABLE CDN.TraNag (TrN_GIDTyp int, TrN_GIDNumer int NOT NULL PRIMARY KEY, TrN_KntNumer int, TrN_DokumentObcy nvarchar(30),
    TrN_Data2 int, TrN_Data3 int, TrN_Termin int, TrN_VatRok int, TrN_VatMiesiac int, TrN_VatDzien int, TrN_VatTyp int,
    TrN_VatRejestr nvarchar(20), TrN_Waluta nvarchar(5), TrN_KursL float, TrN_FormaNazwa nvarchar(20), TrN_ExpoNorm int,
    TrN_VatKorekta nvarchar(3), TrN_NrKorekty nvarchar(30), TrN_Konto nvarchar(20), TrN_NettoR float, TrN_VatR float);
INSERT INTO CDN.TraNag VALUES (2033, 101, 1, N'FS-1/2024', 81462, 81462, 81476, 2024, 1, 10, 2, N'SPRZEDAŻ', N'PLN', 1, N'przelew', 1, N'NIE', N'', N'700-1', 100, 23);
INSERT INTO CDN.TraNag VALUES (2033, 102, 1, N'FS-2/2024', 81464, 81464, 81464, 2024, 1, 12, 2, N'SPRZEDAŻ', N'PLN', 1, N'gotówka', 1, N'NIE', N'', N'701-1', 200, 16);
INSERT INTO CDN.TraNag VALUES (2033, 103, 2, N'FS-3/2024', 81467, 81467, 81481, 2024, 1, 15, 2, N'SPRZEDAŻ', N'EUR', 4.3, N'przelew', 1, N'NIE', N'', N'700-2', 1000, 230);
INSERT INTO CDN.TraNag VALUES (2033, 104, 5, N'FS-4/2024', 81472, 81472, 81486, 2024, 1, 20, 2, N'SPRZEDAŻ', N'PLN', 1, N'przelew', 10, N'NIE', N'', N'700-3', 500, 0);
INSERT INTO CDN.TraNag VALUES (2033, 105, 4, N'FS-5/2024', 81477, 81477, 81491, 2024, 1, 25, 2, N'SPRZEDAŻ', N'PLN', 1, N'przelew', 1, N'NIE', N'', N'700-4', 300, 69);
INSERT INTO CDN.TraNag VALUES (1521, 106, 3, N'FZ-1/2024', 81488, 81488, 81502, 2024, 2, 5, 1, N'ZAKUP', N'PLN', 1, N'przelew', 1, N'NIE', N'', N'701-2', 400, 92);
INSERT INTO CDN.TraNag VALUES (2033, 107, 1, N'FS-6/2024', 81493, 81493, 81507, 2024, 2, 10, 2, N'SPRZEDAŻ', N'PLN', 1, N'przelew', 1, N'NIE', N'', N'730-1', 50, 11.5);

CREATE TABLE CDN.TraVat (TrV_GIDTyp int, TrV_GIDNumer int, TrV_StawkaPod float, TrV_FlagaVat int, TrV_OdliczeniaVat int, TrV_RodzajZakupu int, TrV_Netto float, TrV_Vat float);
INSERT INTO CDN.TraVat VALUES (2033, 101, 23, 1, 1, 1, 100, 23);
INSERT INTO CDN.TraVat VALUES (2033, 102, 8, 1, 1, 1, 200, 16);
INSERT INTO CDN.TraVat VALUES (2033, 103, 23, 1, 1, 1, 1000, 230);
INSERT INTO CDN.TraVat VALUES (2033, 104, 0, 1, 1, 1, 500, 0);
INSERT INTO CDN.TraVat VALUES (2033, 105, 23, 1, 1, 1, 300, 69);
INSERT INTO CDN.TraVat VALUES (1521, 106, 23, 1, 1, 4, 400, 92);
INSERT INTO CDN.TraVat VALUES (2033, 107, 23, 1, 1, 1, 50, 11.5);

CREATE TABLE CDN.TraElem (TrE_GIDTyp int, TrE_GIDNumer int, TrE_GIDLp int, TrE_TwrKod nvarchar(20), TrE_Ilosc float);
INSERT INTO CDN.TraElem VALUES (2033, 101, 1, N'USLUGA', 1);
INSERT INTO CDN.TraElem VALUES (2033, 102, 1, N'TOWAR', 2);
INSERT INTO CDN.TraElem VALUES (2033, 103, 1, N'TOWAR', 10);
INSERT INTO CDN.TraElem VALUES (2033, 104, 1, N'TOWAR', 5);
INSERT INTO CDN.TraElem VALUES (2033, 105, 1, N'USLUGA', 3);
INSERT INTO CDN.TraElem VALUES (1521, 106, 1, N'TOWAR', 4);
INSERT INTO CDN.TraElem VALUES (2033, 107, 1, N'USLUGA', 1);
