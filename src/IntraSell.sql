-- The IntraSell MySQL schema: every table and column that the library's SQL reads or writes.
-- Table names are written in mixed case by the code: the server needs lower_case_table_names=1.
CREATE TABLE ofVars (VarName VARCHAR(100) NOT NULL PRIMARY KEY, VarValue VARCHAR(255));

CREATE TABLE ofAdressen (IDNR INT NOT NULL PRIMARY KEY, Name VARCHAR(100), Mandant INT);
CREATE TABLE `ofAdressen-Settings` (IDNR INT NOT NULL PRIMARY KEY, Kundengruppe VARCHAR(50));
CREATE TABLE `ofAdressen-KundenGruppen` (Gruppe VARCHAR(50) NOT NULL PRIMARY KEY,
  RechungenMitMWST TINYINT(1) NOT NULL DEFAULT 1, KundenNrKreisVon INT, KundenNrKreisBis INT,
  VorgangNrKreisVon INT, VorgangNrKreisBis INT);
CREATE TABLE ofMitarbeiter (IDNR INT NOT NULL PRIMARY KEY, Position VARCHAR(50), Name VARCHAR(100),
  Username VARCHAR(50), Passwort VARCHAR(100), Email VARCHAR(100), Style VARCHAR(20));

CREATE TABLE grLand (IDNR INT NOT NULL PRIMARY KEY, PLZPraefix VARCHAR(10));
CREATE TABLE grPLZ (IDNR VARCHAR(30) NOT NULL PRIMARY KEY, PLZ VARCHAR(16), Ort VARCHAR(100), Land INT);

CREATE TABLE `grArtikel-Kategorien` (ArtKatNr INT NOT NULL PRIMARY KEY, Name VARCHAR(100), Stylesheet VARCHAR(20));
CREATE TABLE grArtikel (ArtNr INT NOT NULL PRIMARY KEY, Bezeichnung VARCHAR(255), ArtKatNr INT,
  EAN VARCHAR(20), Barcode VARCHAR(50), ProduktAktiv TINYINT(1) NOT NULL DEFAULT 1,
  ProduktAktivOnline TINYINT(1) NOT NULL DEFAULT 1, SetArtikel TINYINT(1) NOT NULL DEFAULT 0,
  Gewicht DECIMAL(18,3), Style VARCHAR(20), Picture VARCHAR(255), MWST DECIMAL(5,2),
  PreisATS DECIMAL(18,4), PreisATS_Brutto DECIMAL(18,4));
CREATE TABLE buchSetArtikel (ArtNr INT NOT NULL, UnterArtNr INT, Stk DECIMAL(18,3));
CREATE TABLE `grArtikel-HtmlInfo` (InfoId INT NOT NULL AUTO_INCREMENT PRIMARY KEY, ArtNr INT,
  Description TEXT, Autor VARCHAR(50));

CREATE TABLE buchVorgangTyp (Typ VARCHAR(3) NOT NULL PRIMARY KEY, Druckbezeichnung VARCHAR(50));
CREATE TABLE buchVorgang (Nummer INT NOT NULL, Typ VARCHAR(3) NOT NULL, KundNr INT, KundNr2 INT,
  LieferantNr INT, MitarbeiterNr INT, MandantNr INT, Datum DATETIME, Notiz TEXT, Status VARCHAR(30),
  Summe DECIMAL(18,2) NOT NULL DEFAULT 0, SummeMWST DECIMAL(18,2) NOT NULL DEFAULT 0,
  SummeBrutto DECIMAL(18,2) NOT NULL DEFAULT 0, Bezahlt TINYINT(1) NOT NULL DEFAULT 0,
  Ausgedruckt TINYINT(1) NOT NULL DEFAULT 0, abgeschlossen TINYINT(1) NOT NULL DEFAULT 0,
  ZahlungsBedingung VARCHAR(100), TransportMethode VARCHAR(100), Zahlungsmethode VARCHAR(100),
  Woher VARCHAR(20), Wohin VARCHAR(20), System VARCHAR(50), Zustellzeit VARCHAR(20),
  ZustellzeitBestaetigt VARCHAR(50), ExterneReferenz VARCHAR(100), PRIMARY KEY (Nummer, Typ));
CREATE TABLE `buchVorgang-Artikel` (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Nummer INT NOT NULL,
  Typ VARCHAR(3) NOT NULL, ArtNr INT, Bezeichnung VARCHAR(255), Stk DECIMAL(18,3),
  Preis_Netto DECIMAL(18,4), Preis_Brutto DECIMAL(18,4), MWST DECIMAL(18,4), MWSTSatz DECIMAL(5,2),
  EKpreis DECIMAL(18,4), LieferantNr INT, ArtikelIdentifikation VARCHAR(100), Packung VARCHAR(50),
  Herkunft VARCHAR(50), Incoterm VARCHAR(50), Spezifikation VARCHAR(255), Referenz VARCHAR(100));
CREATE TABLE buchVorgaengeEigenschaften (VorgangTyp VARCHAR(3) NOT NULL, Nummer INT NOT NULL,
  Name VARCHAR(50) NOT NULL, Value VARCHAR(255));
CREATE TABLE buchVorgaengeWaehrung (Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY, VorgangTyp VARCHAR(3),
  Nummer INT, Waehrung VARCHAR(3), Wechselkurs DECIMAL(18,6), Summe DECIMAL(18,2),
  SummeMWST DECIMAL(18,2), SummeBrutto DECIMAL(18,2));

CREATE TABLE buchRechnung (Nummer INT NOT NULL PRIMARY KEY, KundNr INT);
CREATE TABLE `buchRech-Artikel` (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Nummer INT NOT NULL,
  PreisATS DECIMAL(18,4), Stk DECIMAL(18,3));
