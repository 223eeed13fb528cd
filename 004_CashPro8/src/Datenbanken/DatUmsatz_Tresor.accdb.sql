-- DatUmsatz_Tresor.accdb: the sales vault (FenlaVex TresorUmsatz), at the state after the last update step.
-- Column types as the Access stand-in reads them (DATETIME, CURRENCY, BIT, TINYINT, INTEGER, TEXT(n), LONGTEXT);
-- an Access index <name> on table <t> is the SQLite index <t>_<name>.
CREATE TABLE tblUmsatz (
  Umsatz_ID TEXT(50) NOT NULL,
  Bon_ReNr TEXT(30),
  Kunden_ID INTEGER DEFAULT 0,
  Rechnungsdatum DATETIME,
  Umsatzzeit DATETIME,
  PCID TEXT(50),
  Storno TINYINT DEFAULT 0,
  FaelligDatum DATETIME,
  A4 BIT DEFAULT 0,
  BruttoNetto TINYINT DEFAULT 0,
  UserID INTEGER DEFAULT 0,
  ReJahr INTEGER DEFAULT 0,
  MwSt_Kennung TEXT(50),
  UmsatzSignatur TEXT(255),
  UmBruttoVollMwSt CURRENCY DEFAULT 0,
  UmBruttoRedMwSt CURRENCY DEFAULT 0,
  UmsatzNullMwSt CURRENCY DEFAULT 0,
  UmsatzArt INTEGER DEFAULT 0,
  KassenID TEXT(50),
  SignArt TINYINT DEFAULT 0,
  SaveTime DATETIME,
  DemoDaten BIT DEFAULT 0,
  DBSaveErr BIT DEFAULT -1,
  TaxBelegID INTEGER DEFAULT 0,
  TSE_ID INTEGER DEFAULT 0,
  TSE_StartTrans DATETIME,
  TSE_FinishTrans DATETIME,
  TSE_Signatur TEXT(100),
  TSE_SignaturCounter INTEGER DEFAULT 0,
  TSE_TransaktionsNr INTEGER DEFAULT 0,
  TSE_Error TEXT(200),
  TSE_ProcessTypeID TINYINT DEFAULT 0,
  TransaktionstypID TINYINT DEFAULT 0,
  TSE_SerialNo TEXT(80),
  StammID INTEGER DEFAULT 0,
  Tresor_LfdDtsNr INTEGER PRIMARY KEY AUTOINCREMENT
);
CREATE UNIQUE INDEX tblUmsatz_Umsatz_ID ON tblUmsatz (Umsatz_ID);
CREATE INDEX tblUmsatz_Bon_ReNr ON tblUmsatz (Bon_ReNr);
CREATE INDEX tblUmsatz_Kunden_ID ON tblUmsatz (Kunden_ID);
CREATE INDEX tblUmsatz_Rechnungsdatum ON tblUmsatz (Rechnungsdatum);
CREATE INDEX tblUmsatz_PCID ON tblUmsatz (PCID);
CREATE INDEX tblUmsatz_UserID ON tblUmsatz (UserID);
CREATE INDEX tblUmsatz_KassenID ON tblUmsatz (KassenID);
CREATE INDEX tblUmsatz_TaxBelegID ON tblUmsatz (TaxBelegID);
CREATE INDEX tblUmsatz_TSE_ID ON tblUmsatz (TSE_ID);

CREATE TABLE tblUmsatz_Detail (
  U_ID TEXT(50),
  ArtikelNr TEXT(50),
  Artikelbezeichnung TEXT(255),
  Menge DOUBLE DEFAULT 0,
  MwSt_ID INTEGER DEFAULT 0,
  EPBrutto CURRENCY DEFAULT 0,
  Artikel_ID INTEGER DEFAULT 0,
  GesamtNetto CURRENCY DEFAULT 0,
  GesamtBrutto CURRENCY DEFAULT 0,
  RabattBetrag CURRENCY DEFAULT 0,
  Sonderpreis BIT DEFAULT 0,
  Sonderposten TINYINT DEFAULT 0,
  Warengruppe INTEGER DEFAULT 0,
  Sonderpreis_Diff CURRENCY DEFAULT 0,
  Memo_Text LONGTEXT,
  Zahlungsart INTEGER DEFAULT 0,
  Einheit TEXT(50),
  Lieferschein_Nr TEXT(50),
  UZA INTEGER DEFAULT 0,
  KontoNr TEXT(50),
  Gegenkonto TEXT(50),
  Rabatt_Satz DOUBLE DEFAULT 0,
  Info_Zusatz TEXT(255),
  AGroesse TEXT(50),
  AZusatz TEXT(255),
  EK DOUBLE DEFAULT 0,
  BestellNr TEXT(50),
  Erlaeuterungen LONGTEXT,
  ID_DetailGuid TEXT(50),
  EPNetto DOUBLE DEFAULT 0,
  VMPAddOn TEXT(255),
  VMPArtikel BIT DEFAULT 0,
  DatevBuSchluessel TEXT(50),
  DatevKostStell1 TEXT(50),
  AutoRoundBu BIT DEFAULT 0,
  Retour BIT DEFAULT 0,
  TaxDetailID INTEGER DEFAULT 0,
  ProcessID INTEGER DEFAULT 0,
  Tresor_LfdDtsNr INTEGER PRIMARY KEY AUTOINCREMENT,
  CONSTRAINT RS_tblUmsatztblUmsatz_Detail FOREIGN KEY (U_ID) REFERENCES tblUmsatz (Umsatz_ID) ON DELETE CASCADE
);
CREATE INDEX tblUmsatz_Detail_U_ID ON tblUmsatz_Detail (U_ID);
CREATE INDEX tblUmsatz_Detail_IDID_DetailGuid ON tblUmsatz_Detail (ID_DetailGuid);
CREATE INDEX tblUmsatz_Detail_Artikel_ID ON tblUmsatz_Detail (Artikel_ID);
CREATE INDEX tblUmsatz_Detail_TaxDetailID ON tblUmsatz_Detail (TaxDetailID);

CREATE TABLE tblUmsatz_ReDetails (
  U_ID TEXT(50),
  ReAdresse LONGTEXT,
  AufbewahrHinweis BIT DEFAULT 0,
  KdnUIDNummer TEXT(50),
  Skonto DOUBLE DEFAULT 0,
  Skonto_Tage_A INTEGER DEFAULT 0,
  Skonto_Tage_B INTEGER DEFAULT 0,
  Zahlungsinfo LONGTEXT,
  KdnInfoText LONGTEXT,
  BetragErhalten BIT DEFAULT 0,
  EKRechnung TINYINT DEFAULT 0,
  KdnNr TEXT(50),
  VATReversed BIT DEFAULT 0,
  LiefDatum DATETIME,
  Projektnummer TEXT(100),
  Bestelltdurch TEXT(100),
  KdnFirma TEXT(60),
  KdnAdressZusatz TEXT(100),
  KdnAnrede TEXT(50),
  KdnName TEXT(60),
  KdnVorname TEXT(60),
  KdnStrasse TEXT(150),
  KdnPLZ TEXT(15),
  KdnOrt TEXT(150),
  KdnCountry TEXT(100),
  KundenTyp SMALLINT DEFAULT 0,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT,
  CONSTRAINT tblUmsatz_tblUmsatzReDetails FOREIGN KEY (U_ID) REFERENCES tblUmsatz (Umsatz_ID) ON UPDATE CASCADE ON DELETE CASCADE
);
CREATE INDEX tblUmsatz_ReDetails_TID ON tblUmsatz_ReDetails (U_ID);
CREATE INDEX tblUmsatz_ReDetails_IDProjektnummer ON tblUmsatz_ReDetails (Projektnummer);
CREATE INDEX tblUmsatz_ReDetails_IDKdnUIDNummer ON tblUmsatz_ReDetails (KdnUIDNummer);

CREATE TABLE tblBelegNr (
  BelegID INTEGER DEFAULT 0,
  BelegNr TEXT(30),
  BelegSelect TINYINT DEFAULT 0,
  Status TEXT(50) DEFAULT 'Beleg-Nummer nicht verarbeitet!',
  KassenNr INTEGER DEFAULT 0,
  KassenID TEXT(50),
  ErstellDatum DATETIME,
  Demo BIT DEFAULT 0,
  UmsatzID TEXT(50) DEFAULT 'Fehler',
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);
CREATE INDEX tblBelegNr_BelegID ON tblBelegNr (BelegID);
CREATE INDEX tblBelegNr_BelegNr ON tblBelegNr (BelegNr);
CREATE INDEX tblBelegNr_KassenID ON tblBelegNr (KassenID);
CREATE INDEX tblBelegNr_BelegSelect ON tblBelegNr (BelegSelect);
CREATE INDEX tblBelegNr_ErstellDatum ON tblBelegNr (ErstellDatum);

CREATE TABLE tblUmsatzErrorLog (
  BelegNr TEXT(30),
  ErrorDescription LONGTEXT,
  ErrorTime DATETIME,
  ErrorTable TEXT(50),
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);

CREATE TABLE tblTageabschluss (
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
  ErstellArt TINYINT,
  KassenID TEXT(40),
  TSE_ID INTEGER DEFAULT 0,
  StammID INTEGER DEFAULT 0,
  UmsatzFLL CURRENCY DEFAULT 0,
  TSE_StartTrans DATETIME,
  ZahleingangFLL CURRENCY DEFAULT 0,
  TSE_FinishTrans DATETIME,
  TSE_Signatur TEXT(100),
  TSE_SignaturCounter INTEGER DEFAULT 0,
  TSE_TransaktionsNr INTEGER DEFAULT 0,
  TSE_Error TEXT(200),
  TSE_ProcessTypeID TINYINT DEFAULT 0,
  TransaktionstypID TINYINT DEFAULT 0,
  TSE_ProcessData LONGTEXT,
  Zeitstempel DATETIME,
  TAIndex INTEGER PRIMARY KEY AUTOINCREMENT
);
CREATE INDEX tblTageabschluss_PCID ON tblTageabschluss (PCID);
CREATE INDEX tblTageabschluss_TANr ON tblTageabschluss (TANr);
CREATE INDEX tblTageabschluss_UserID ON tblTageabschluss (UserID);
CREATE INDEX tblTageabschluss_TID ON tblTageabschluss (TID);
CREATE INDEX tblTageabschluss_KassenID ON tblTageabschluss (KassenID);

CREATE TABLE tblBelegReNr_Error (
  UserName TEXT(50),
  Zeitstempel DATETIME,
  FehlerGrund LONGTEXT,
  BelegArt TEXT(20),
  BelegRe_Tresor INTEGER DEFAULT 0,
  BelegRe_DB INTEGER DEFAULT 0,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);

CREATE TABLE tblKdnProtokoll (
  AenderungsDate DATETIME,
  Bezeichner TEXT(50),
  Aenderungen LONGTEXT,
  ChangeTyp INTEGER DEFAULT 0,
  Benutzer TEXT(50),
  KdnID INTEGER DEFAULT 0,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);
CREATE INDEX tblKdnProtokoll_KdnID ON tblKdnProtokoll (KdnID);

CREATE TABLE tblSystemDatumChange (
  UserName TEXT(50),
  PCID TEXT(50),
  SysDateChange DATETIME,
  LastCashProDate DATETIME,
  Umstellungsgrund LONGTEXT,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);

CREATE TABLE tblDBKonsistenz_Check (
  dTimeStamp DATETIME,
  PCID TEXT(50),
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);
CREATE INDEX tblDBKonsistenz_Check_PCID ON tblDBKonsistenz_Check (PCID);
