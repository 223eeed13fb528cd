-- DatDaten_be.mdb: the front end's master data backend; here the tables FenlaVex reads (the launcher's follow).
-- Column types as the Access stand-in reads them; an Access index <name> on table <t> is the SQLite index <t>_<name>.
-- tblOptionen_User: one row per registered till (PC); RegToken holds its registration.
CREATE TABLE tblOptionen_User (
  KassenID TEXT(50),
  AktBonNr INTEGER DEFAULT 0,
  KassenNr INTEGER DEFAULT 0,
  LfdUsID INTEGER PRIMARY KEY AUTOINCREMENT,
  Opt_Id INTEGER,
  PCID TEXT(255),
  KassenGuid TEXT(50),
  RegToken LONGTEXT,
  ProgVersion TEXT(250),
  KasseInstall TEXT(20),
  KassWechselHistorie LONGTEXT,
  DigZugFeRD BIT DEFAULT 0,
  DigRePrint BIT DEFAULT 0,
  DigTAPrint BIT DEFAULT 0
);

CREATE TABLE tblDtsProtokoll (
  AenderungsDate DATETIME,
  Bezeichner TEXT(50),
  Aenderungen LONGTEXT,
  Typ INTEGER DEFAULT 0,
  Benutzer TEXT(50),
  DTSID INTEGER DEFAULT 0,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);

CREATE TABLE tblTagesabschluss (
  TANr INTEGER DEFAULT 0,
  PCID TEXT(50),
  KBestandAlt CURRENCY DEFAULT 0,
  KBestandNeu CURRENCY DEFAULT 0,
  Tagesdatum DATETIME,
  Erledigt TINYINT DEFAULT 0,
  Barverkauf CURRENCY DEFAULT 0,
  BezahlteRechnung CURRENCY DEFAULT 0,
  SonstBareinnahmen CURRENCY DEFAULT 0,
  Barentnahme CURRENCY DEFAULT 0,
  Kassenentnahme CURRENCY DEFAULT 0,
  Sollbestand CURRENCY DEFAULT 0,
  IstBestand CURRENCY DEFAULT 0,
  Kassendifferenz CURRENCY DEFAULT 0,
  EntnahmeBank CURRENCY DEFAULT 0,
  UserID INTEGER DEFAULT 0,
  Muenze1 INTEGER DEFAULT 0,
  Muenze2 INTEGER DEFAULT 0,
  Muenze3 INTEGER DEFAULT 0,
  Muenze4 INTEGER DEFAULT 0,
  Muenze5 INTEGER DEFAULT 0,
  Muenze6 INTEGER DEFAULT 0,
  Muenze7 INTEGER DEFAULT 0,
  Muenze8 INTEGER DEFAULT 0,
  Schein1 INTEGER DEFAULT 0,
  Schein2 INTEGER DEFAULT 0,
  Schein3 INTEGER DEFAULT 0,
  Schein4 INTEGER DEFAULT 0,
  Schein5 INTEGER DEFAULT 0,
  Schein6 INTEGER DEFAULT 0,
  Schein7 INTEGER DEFAULT 0,
  Kartenzahlungen CURRENCY DEFAULT 0,
  TAHash TEXT(255),
  TID TEXT(25),
  Verified TEXT(150),
  ErstellArt TINYINT
);

CREATE TABLE tblStammHistorie_Detail (
  cashserialno TEXT(50),
  softwareversion TEXT(20),
  StammID INTEGER DEFAULT 0,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);

CREATE TABLE tblAnrede (
  Anrede_ID INTEGER PRIMARY KEY AUTOINCREMENT,
  Anrede_Text TEXT(50)
);

CREATE TABLE tblKundendaten (
  Kunden_ID INTEGER PRIMARY KEY AUTOINCREMENT,
  KundenNr TEXT(50),
  Kunden_Name TEXT(60),
  Kunden_Vorname TEXT(60),
  Firma TEXT(60),
  "Straße" TEXT(150),
  PLZ TEXT(15),
  Ort TEXT(150),
  KundenTyp SMALLINT DEFAULT 0,
  Land TEXT(100),
  AdressZusatz TEXT(100),
  Anrede INTEGER DEFAULT 0
);

-- Launcher (CashPro8): options, registered tills, users, update history.
-- WartIntervall (days between maintenance runs), AutoBackup (1 = daily backup) and BackupPfad (backup folder) are the
-- columns the launcher reads without naming them. BackupManuell/BackupManNotiz are added by the launcher's update step.
CREATE TABLE tblOptionen (
  ID_Opt INTEGER PRIMARY KEY AUTOINCREMENT,
  Jahr INTEGER,
  WartDate DATETIME,
  WartIntervall BYTE DEFAULT 7,
  AutoBackup BYTE DEFAULT 0,
  BackupDate DATETIME,
  BackupPfad TEXT(255),
  AutoUpdate BIT DEFAULT 0,
  Update_Date DATETIME,
  UserAccountName TEXT(100),
  UserAnmeldung BYTE DEFAULT 2,
  UserKassKey BYTE DEFAULT 0,
  FrontEnd INTEGER DEFAULT 1
);
INSERT INTO tblOptionen (ID_Opt, Jahr, WartDate, BackupDate, Update_Date)
  VALUES (1, CAST(strftime('%Y', 'now', 'localtime') AS INTEGER), julianday(date('now', 'localtime')) - 2415018.5,
          julianday(date('now', 'localtime')) - 2415018.5, julianday(date('now', 'localtime')) - 2415018.5);

CREATE TABLE tblUser (
  UserID INTEGER PRIMARY KEY AUTOINCREMENT,
  User TEXT(50),
  Passwort TEXT(50)
);

CREATE TABLE tblUpdateHistorie (
  ID INTEGER PRIMARY KEY AUTOINCREMENT,
  PCID TEXT(255),
  UpdateVersInstalled TEXT(255),
  UpdateVersFileDateTime DATETIME,
  InstallTime DATETIME
);
