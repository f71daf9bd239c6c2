-- Stand-in for the host ERP's side: the MySQL catalogues (databases) of the handcraft program, with only
-- the tables and columns that the monitor (002) and the transfer service (004) read or write, the database
-- user the programs log on with, and the settings rows the jobs read before they can run.
-- Load as root, again and again (it drops and re-creates everything):  mariadb < stubs/handwerk/handwerk.sql
-- The catalogue names are those of stubs/handwerk/ERP/hw2000.ini, [SQLServerKataloge].
-- Views: the ERP's server compares table names without case and the code names some tables in two
-- spellings, or reads a table through another catalogue; each such name is a view on the one real table.

SET NAMES utf8mb4;

DROP DATABASE IF EXISTS hw_auftrag;
DROP DATABASE IF EXISTS hw_projekt;
DROP DATABASE IF EXISTS hw_adressen;
DROP DATABASE IF EXISTS hw_arbeit;
DROP DATABASE IF EXISTS hw_briefe;
DROP DATABASE IF EXISTS hw_daten;
DROP DATABASE IF EXISTS hw_angebot;
DROP DATABASE IF EXISTS hw_rechnung;
DROP DATABASE IF EXISTS hw_liefers;
DROP DATABASE IF EXISTS hw_gutschr;
DROP DATABASE IF EXISTS hw_bestell;
DROP DATABASE IF EXISTS hw_wartung;
DROP DATABASE IF EXISTS hw_blgeinst;
DROP DATABASE IF EXISTS hw_material;
DROP DATABASE IF EXISTS hw_hwsystem;

CREATE DATABASE hw_auftrag CHARACTER SET utf8mb4;
CREATE DATABASE hw_projekt CHARACTER SET utf8mb4;
CREATE DATABASE hw_adressen CHARACTER SET utf8mb4;
CREATE DATABASE hw_arbeit CHARACTER SET utf8mb4;
CREATE DATABASE hw_briefe CHARACTER SET utf8mb4;
CREATE DATABASE hw_daten CHARACTER SET utf8mb4;
CREATE DATABASE hw_angebot CHARACTER SET utf8mb4;
CREATE DATABASE hw_rechnung CHARACTER SET utf8mb4;
CREATE DATABASE hw_liefers CHARACTER SET utf8mb4;
CREATE DATABASE hw_gutschr CHARACTER SET utf8mb4;
CREATE DATABASE hw_bestell CHARACTER SET utf8mb4;
CREATE DATABASE hw_wartung CHARACTER SET utf8mb4;
CREATE DATABASE hw_blgeinst CHARACTER SET utf8mb4;
CREATE DATABASE hw_material CHARACTER SET utf8mb4;
CREATE DATABASE hw_hwsystem CHARACTER SET utf8mb4;

-- The programs' user (hw2000.ini [SQLServer] User / PASSWORD), over TCP and the socket
DROP USER IF EXISTS 'androidws'@'localhost', 'androidws'@'127.0.0.1', 'androidws'@'::1';
CREATE USER 'androidws'@'localhost' IDENTIFIED BY 'androidws';
CREATE USER 'androidws'@'127.0.0.1' IDENTIFIED BY 'androidws';
CREATE USER 'androidws'@'::1' IDENTIFIED BY 'androidws';
GRANT ALL PRIVILEGES ON `hw\_%`.* TO 'androidws'@'localhost';
GRANT ALL PRIVILEGES ON `hw\_%`.* TO 'androidws'@'127.0.0.1';
GRANT ALL PRIVILEGES ON `hw\_%`.* TO 'androidws'@'::1';

-- ---------------------------------------------------------------- daten: settings
USE hw_daten;
CREATE TABLE Stdrdwerte (feld VARCHAR(100) NOT NULL PRIMARY KEY, Wert TEXT NULL);
CREATE VIEW StdrdWerte AS SELECT * FROM Stdrdwerte;
INSERT INTO Stdrdwerte (feld, Wert) VALUES
 ('Android_WSURL', 'http://localhost:8733/TransferService'),
 ('Android_WSBenutzer', '1000'),
 ('Android_WSPasswort', 'geheim'),
 ('Android_VersIst_WinDienst', '1.0.0.0'),
 ('BelegHis_Auftrag', 'True'),
 ('BelegHis_Rechnung', 'True'),
 ('BelegHis_Angebot', 'True'),
 ('BelegHis_Lieferschein', 'True'),
 ('BelegHis_Gutschrift', 'True'),
 ('BelegHis_WaBericht', 'True'),
 ('BelegHis_Tage', '365'),
 ('BelegHis_Taglohn', '-1'),
 ('BelegHis_Projekt', '-1'),
 ('ArbeitstundenMitLohnGrpText', '0');

-- ---------------------------------------------------------------- projekt: spool, transfer history, projects
USE hw_projekt;
CREATE TABLE MobilSpool (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Belegart VARCHAR(50) NULL,
 BelegNr VARCHAR(100) NULL, MitarbNr INT NULL, Gesendet DATETIME NULL, MobilApp VARCHAR(50) NULL,
 TabFilter TEXT NULL, MitarbListe TEXT NULL);
CREATE TABLE Mobilstatus (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Tabelle VARCHAR(50) NULL,
 KeyID VARCHAR(100) NULL, Datum DATETIME NULL, MitArbNr INT NULL, Status VARCHAR(100) NULL);
CREATE TABLE MobilStatusBelege (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Belegart VARCHAR(50) NULL,
 BelegNr VARCHAR(100) NULL, Status VARCHAR(100) NULL, ProjektID INT NULL, DatumZeit DATETIME NULL,
 MitarbeiterNr INT NULL);
CREATE TABLE MobilBelegSum (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Nr INT NULL, Belegart VARCHAR(50) NULL);
CREATE TABLE mobAndroidEinst (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Feld VARCHAR(100) NULL,
 Wert TEXT NULL, DateiType VARCHAR(50) NULL);
CREATE TABLE StatusAbarbeitung (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Status VARCHAR(100) NULL);
CREATE TABLE StatusAbarbeitungU (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Status VARCHAR(100) NULL,
 StatusU VARCHAR(100) NULL);
CREATE TABLE StatusAbarbeitungFolge (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Status VARCHAR(100) NULL,
 StatusFolge VARCHAR(100) NULL);
CREATE TABLE Projekt (ProjektID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Bez VARCHAR(255) NULL,
 Suchwort VARCHAR(100) NULL);
CREATE TABLE Projektstdrdwerte (Feld VARCHAR(100) NOT NULL PRIMARY KEY, wert TEXT NULL);
INSERT INTO Projektstdrdwerte (Feld, wert) VALUES ('EKLohnNurLohnkosten', '0');

-- ---------------------------------------------------------------- blgeinst: document numbers, wages
USE hw_blgeinst;
CREATE TABLE BelegNr (feld VARCHAR(100) NOT NULL PRIMARY KEY, wert VARCHAR(100) NULL);
INSERT INTO BelegNr (feld, wert) VALUES ('AuftragNr', '1000');
CREATE TABLE Lohnarten (LohnartNr VARCHAR(20) NOT NULL PRIMARY KEY, Bez VARCHAR(255) NULL,
 Aufschlagsatz DOUBLE NULL, DMGesamt DOUBLE NULL, KzStd TINYINT NULL, KzProduktiv TINYINT NULL);
CREATE VIEW lohnarten AS SELECT * FROM Lohnarten;
CREATE TABLE LohnGrp (LohnHptGrp INT NOT NULL, LohnGrp INT NOT NULL, Bez VARCHAR(255) NULL, EK1 DOUBLE NULL,
 Aufschlag1 DOUBLE NULL, EK2 DOUBLE NULL, Aufschlag2 DOUBLE NULL, EKLohnProStd DOUBLE NULL,
 VKLohnProStd DOUBLE NULL, AufschlagLohnProStd DOUBLE NULL, PRIMARY KEY (LohnHptGrp, LohnGrp));

-- ---------------------------------------------------------------- arbeit: working times
USE hw_arbeit;
CREATE TABLE Arbeitsbericht (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, GUID VARCHAR(64) NULL,
 Belegart VARCHAR(50) NULL, BelegNr INT NULL, ProjektID INT NULL, MitarbeiterNr INT NULL, Arbeiten TEXT NULL,
 Datum DATETIME NULL, VonZeit DATETIME NULL, BisZeit DATETIME NULL, Pause DATETIME NULL, Stunden DOUBLE NULL,
 LohnartNr VARCHAR(20) NULL, KzStd TINYINT NULL, LohnGrp INT NULL, LohnProStd DOUBLE NULL, EKLohn DOUBLE NULL,
 LohnProStdGes DOUBLE NULL, DMGesamt DOUBLE NULL);

-- ---------------------------------------------------------------- adressen: customers, staff, calendar
USE hw_adressen;
CREATE TABLE Kdn (Nr INT NOT NULL PRIMARY KEY, Anrede VARCHAR(50) NULL, Tel1 VARCHAR(100) NULL,
 Tel2 VARCHAR(100) NULL, Tel3 VARCHAR(100) NULL, Tel4 VARCHAR(100) NULL, ArtikelTreeID INT NULL);
CREATE TABLE KdnObj (ObjID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, ObjAnrede VARCHAR(50) NULL,
 ObjTel1 VARCHAR(100) NULL, ObjTel2 VARCHAR(100) NULL, ObjTel3 VARCHAR(100) NULL, ObjTel4 VARCHAR(100) NULL,
 ObjLaengengrad VARCHAR(50) NULL, ObjBreitengrad VARCHAR(50) NULL);
CREATE TABLE Sachbearbeiter (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100) NULL,
 Tel VARCHAR(100) NULL);
CREATE TABLE Mitarb (Nr INT NOT NULL PRIMARY KEY, Name1 VARCHAR(100) NULL, LohnGrp INT NULL);
CREATE TABLE MitarbMobilAndroid (MitArbNr INT NOT NULL PRIMARY KEY);
CREATE TABLE zME (ME VARCHAR(20) NOT NULL PRIMARY KEY);
CREATE VIEW Lohnarten AS SELECT * FROM hw_blgeinst.Lohnarten;
CREATE TABLE KalenderTermine (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, GUID VARCHAR(64) NULL,
 Belegart VARCHAR(50) NULL, BelegNr INT NULL, MitarbeiterNr INT NULL, VonDatum DATETIME NULL,
 VonZeit DATETIME NULL, BisDatum DATETIME NULL, BisZeit DATETIME NULL, Suchbegriff VARCHAR(255) NULL,
 Beschreibung TEXT NULL, MeldeDatumZeit DATETIME NULL, LastUpdated DATETIME NULL);

-- ---------------------------------------------------------------- briefe: documents
USE hw_briefe;
CREATE TABLE DokumentDateien (DateiNr VARCHAR(64) NOT NULL PRIMARY KEY, Belegart VARCHAR(50) NULL,
 BelegNr INT NULL, DateiBez VARCHAR(255) NULL, DateiEndung VARCHAR(20) NULL, MitarbNr INT NULL,
 DatumZeit DATETIME NULL, DateiKByte VARCHAR(50) NULL, DateiName VARCHAR(255) NULL);

-- ---------------------------------------------------------------- auftrag: orders, maintenance reports, fault reports
USE hw_auftrag;
CREATE TABLE Auftrag (Nr INT NOT NULL PRIMARY KEY, AuftragGUID VARCHAR(64) NULL,
 Datum DATETIME NULL, Abgeschlossen DATETIME NULL, Kategorie VARCHAR(100) NULL, Vortext LONGTEXT NULL,
 Vortext2 LONGTEXT NULL, Notiz LONGTEXT NULL, Sachbearbeiter VARCHAR(100) NULL, MitarbNr INT NULL,
 AuftragErteiltdurch VARCHAR(255) NULL, KundenNr INT NULL, Matchcode VARCHAR(100) NULL, Name1 VARCHAR(255) NULL,
 Name2 VARCHAR(255) NULL, Name3 VARCHAR(255) NULL, `Straße` VARCHAR(255) NULL, `P-PLZ` VARCHAR(20) NULL,
 `P-Ort` VARCHAR(100) NULL, Ansprechpartner VARCHAR(255) NULL, Objekt VARCHAR(255) NULL,
 Montagestelle VARCHAR(255) NULL, ObjMatchcode VARCHAR(100) NULL, ObjName1 VARCHAR(255) NULL,
 ObjName2 VARCHAR(255) NULL, ObjName3 VARCHAR(255) NULL, `ObjStraße` VARCHAR(255) NULL, `ObjP-PLZ` VARCHAR(20) NULL,
 `ObjP-Ort` VARCHAR(100) NULL, ObjAnsprechpartner VARCHAR(255) NULL, ObjID INT NULL, ProjektID INT NULL,
 NrTempMobil VARCHAR(50) NULL, StatusAbarbeitung VARCHAR(100) NULL, StatusAbarbeitungU VARCHAR(100) NULL,
 StatusDatumZeit DATETIME NULL, Wiedervorlage DATETIME NULL, LastUpdateFirma DATETIME NULL,
 LastUpdateMobil DATETIME NULL, Status VARCHAR(100) NULL, AutoNumStep INT NULL DEFAULT 1);
CREATE TABLE AuftragTitel (TitelID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Nr INT NULL, TitelNrInt INT NULL,
 TitelNr VARCHAR(20) NULL, TitelBez VARCHAR(255) NULL, Datum DATETIME NULL);
CREATE TABLE AuftragPos (PosID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, TitelID INT NULL, ParentID INT NULL,
 PosNrInt INT NULL, PosNr VARCHAR(20) NULL, PosArt VARCHAR(50) NULL, IdentNr VARCHAR(100) NULL, Text TEXT NULL,
 Textspeicher LONGTEXT NULL, VPE DOUBLE NULL, ME VARCHAR(20) NULL, Menge DOUBLE NULL, EK DOUBLE NULL,
 Aufschlag DOUBLE NULL, VK DOUBLE NULL, EKMat DOUBLE NULL, VKMat DOUBLE NULL, PosGUID VARCHAR(64) NULL);
CREATE TABLE AuftragStatusAbarbeitungHis (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, GUID VARCHAR(64) NULL,
 Nr INT NULL, Status VARCHAR(100) NULL, StatusU VARCHAR(100) NULL, StatusDatumZeit DATETIME NULL,
 Sachbearbeiter VARCHAR(100) NULL, StatusBemerkungen TEXT NULL, Wiedervorlage DATETIME NULL,
 Kategorie VARCHAR(100) NULL);
CREATE TABLE WaBericht LIKE Auftrag;
CREATE TABLE WaBerichtTitel LIKE AuftragTitel;
CREATE TABLE WaBerichtPos LIKE AuftragPos;
CREATE TABLE WaBerichtStatusAbarbeitungHis LIKE AuftragStatusAbarbeitungHis;
CREATE TABLE BuO_Auftrag (Nr INT NOT NULL PRIMARY KEY, Datumeingang DATETIME NULL, TerminEnde DATETIME NULL,
 Stoerungsart VARCHAR(100) NULL, Bemerkungen LONGTEXT NULL, StatusBemerkungen TEXT NULL,
 Sachbearbeiter VARCHAR(100) NULL, MitarbNr INT NULL, AnfName VARCHAR(255) NULL, AnfTel VARCHAR(100) NULL,
 KundenNr INT NULL, Matchcode VARCHAR(100) NULL, Name1 VARCHAR(255) NULL, Name2 VARCHAR(255) NULL,
 Name3 VARCHAR(255) NULL, `Straße` VARCHAR(255) NULL, `P-PLZ` VARCHAR(20) NULL, `P-Ort` VARCHAR(100) NULL,
 Ansprechpartner VARCHAR(255) NULL, Objekt VARCHAR(255) NULL, KzNotfall TINYINT(1) NULL, Etage VARCHAR(100) NULL,
 ObjMatchcode VARCHAR(100) NULL, ObjName1 VARCHAR(255) NULL, ObjName2 VARCHAR(255) NULL, ObjName3 VARCHAR(255) NULL,
 ObjStrasse VARCHAR(255) NULL, `ObjP-PLZ` VARCHAR(20) NULL, `ObjP-Ort` VARCHAR(100) NULL,
 ObjAnsprechpartner VARCHAR(255) NULL, ObjID INT NULL, StatusAbarbeitung VARCHAR(100) NULL,
 Status VARCHAR(100) NULL, StatusDatumZeit DATETIME NULL, Wiedervorlage DATETIME NULL, Bereich VARCHAR(255) NULL,
 Raum VARCHAR(255) NULL, Inventar VARCHAR(255) NULL, Schaden TEXT NULL, Mobilstatus VARCHAR(100) NULL,
 BelegStunden DOUBLE NULL, BelegEKLohn DOUBLE NULL, BelegEKMat DOUBLE NULL, BelegEKFremd DOUBLE NULL,
 BelegEK DOUBLE NULL, BelegVK DOUBLE NULL);
CREATE TABLE BuO_AuftragPos (PosID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Nr INT NULL, ParentID INT NULL,
 PosNrInt INT NULL, PosNr VARCHAR(20) NULL, PosArt VARCHAR(50) NULL, IdentNr VARCHAR(100) NULL, Text TEXT NULL,
 Textspeicher LONGTEXT NULL, VPE DOUBLE NULL, PE DOUBLE NULL, ME VARCHAR(20) NULL, Menge DOUBLE NULL,
 VK DOUBLE NULL, PosVK DOUBLE NULL, PosAufschlag DOUBLE NULL, EKMat DOUBLE NULL, PosEKMat DOUBLE NULL,
 PosEKFremd DOUBLE NULL, PosEKLohn DOUBLE NULL, PosEK DOUBLE NULL, SchadenLfdNr INT NULL, PosGUID VARCHAR(64) NULL);
CREATE TABLE BuO_AuftragPosMat (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Nr INT NULL, ParentID INT NULL,
 PosArt VARCHAR(50) NULL, IdentNr VARCHAR(100) NULL, Text TEXT NULL, Textspeicher LONGTEXT NULL, VPE DOUBLE NULL,
 PE DOUBLE NULL, ME VARCHAR(20) NULL, Menge DOUBLE NULL, EKMat DOUBLE NULL, PosEKMat DOUBLE NULL,
 SchadenLfdNr INT NULL, PosGUID VARCHAR(64) NULL);
CREATE TABLE BuO_AuftragStatusHistorie (ID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Nr INT NULL,
 StatusAbarbeitung VARCHAR(100) NULL, Status VARCHAR(100) NULL, StatusDatumZeit DATETIME NULL,
 Sachbearbeiter VARCHAR(100) NULL, StatusBemerkungen TEXT NULL, Wiedervorlage DATETIME NULL,
 Stoerungsart VARCHAR(100) NULL);
CREATE VIEW Buo_AuftragPos AS SELECT * FROM BuO_AuftragPos;
CREATE VIEW Buo_AuftragPosMat AS SELECT * FROM BuO_AuftragPosMat;
-- the working times as the order catalogue sees them: the wage type's KzStd comes from Lohnarten
CREATE VIEW Arbeitsbericht AS SELECT ID, GUID, Belegart, BelegNr, ProjektID, MitarbeiterNr, Arbeiten, Datum, VonZeit, BisZeit,
 Pause, Stunden, LohnartNr, LohnGrp, LohnProStd, EKLohn, LohnProStdGes, DMGesamt FROM hw_arbeit.Arbeitsbericht;
CREATE VIEW Lohnarten AS SELECT * FROM hw_blgeinst.Lohnarten;
CREATE VIEW Projekt AS SELECT * FROM hw_projekt.Projekt;

-- ---------------------------------------------------------------- wartung: the maintenance reports kept in auftrag
USE hw_wartung;
CREATE VIEW WaBericht AS SELECT * FROM hw_auftrag.WaBericht;
CREATE VIEW WaBerichtTitel AS SELECT * FROM hw_auftrag.WaBerichtTitel;
CREATE VIEW WaBerichtPos AS SELECT * FROM hw_auftrag.WaBerichtPos;

-- ---------------------------------------------------------------- angebot, rechnung, liefers, gutschr:
-- documents read by the order export's document history (BelegHis_*)
USE hw_angebot;
CREATE TABLE Angebot (Nr INT NOT NULL PRIMARY KEY, Datum DATETIME NULL, KundenNr INT NULL, Objekt VARCHAR(255) NULL,
 MitarbNr INT NULL, ProjektID INT NULL, Notiz LONGTEXT NULL, Vortext LONGTEXT NULL);
CREATE TABLE AngebotTitel (TitelID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Nr INT NULL);
CREATE TABLE AngebotPos (PosID INT NOT NULL AUTO_INCREMENT PRIMARY KEY, TitelID INT NULL, Menge DOUBLE NULL,
 ME VARCHAR(20) NULL, Text TEXT NULL);
USE hw_rechnung;
CREATE TABLE Rechnung LIKE hw_angebot.Angebot;
CREATE TABLE RechnungTitel LIKE hw_angebot.AngebotTitel;
CREATE TABLE RechnungPos LIKE hw_angebot.AngebotPos;
USE hw_liefers;
CREATE TABLE Lieferschein LIKE hw_angebot.Angebot;
CREATE TABLE LieferscheinTitel LIKE hw_angebot.AngebotTitel;
CREATE TABLE LieferscheinPos LIKE hw_angebot.AngebotPos;
USE hw_gutschr;
CREATE TABLE Gutschrift LIKE hw_angebot.Angebot;
CREATE TABLE GutschriftTitel LIKE hw_angebot.AngebotTitel;
CREATE TABLE GutschriftPos LIKE hw_angebot.AngebotPos;
