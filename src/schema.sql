-- The tables and columns that CambiaIva reads and writes, with a few sample rows.
CREATE TABLE IVA (idIva int PRIMARY KEY, DexIva nvarchar(50), defaultvalue int);
CREATE TABLE Articolo (idArticolo int PRIMARY KEY, Descrizione nvarchar(50), IdIvaVendita int, IdIvaAcquisto int);
CREATE TABLE OpzioneAzienda (idOpzioneAzienda int PRIMARY KEY, ValoreNumerico int);
CREATE TABLE RegistratoreFiscale (idRegistratoreFiscale int PRIMARY KEY, Rep1 int, rep2 int, rep3 int, rep4 int, rep5 int, rep6 int, rep7 int, rep8 int, rep9 int, rep10 int, rep11 int, rep12 int, rep13 int, rep14 int, rep15 int, rep16 int, rep17 int, rep18 int, rep19 int, rep20 int);
INSERT INTO IVA VALUES (1, 'IVA 20%', 0), (2, 'IVA 21%', 1), (3, 'IVA 10%', 0), (4, 'IVA 4%', 0);
INSERT INTO Articolo VALUES (1, 'Penna', 2, 2), (2, 'Libro', 4, 4), (3, 'Pane', 3, 2);
INSERT INTO OpzioneAzienda VALUES (39, 2), (40, 2), (41, 3), (42, 2), (43, 2), (44, 2), (181, 2), (200, 2);
INSERT INTO RegistratoreFiscale VALUES (1, 2, 3, 4, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2);
