-- DatUmsatz_Archiv.accdb: the archive of the sales (copies of DatUmsatz_be.mdb's tables and DatDaten_be.mdb's
-- tblTagesabschluss), keyed and related as the archive update step leaves them.
-- Column types as the Access stand-in reads them; an Access index <name> on table <t> is the SQLite index <t>_<name>.
CREATE TABLE tblUmsatz (
  Umsatz_ID TEXT(50) PRIMARY KEY,
  RechnungsNr TEXT(30),
  Kunden_ID INTEGER DEFAULT 0,
  Rechnungsdatum DATETIME,
  Umsatzzeit DATETIME,
  PCID TEXT(50),
  Storno TINYINT DEFAULT 0,
  FaelligDatum DATETIME,
  A4 BIT DEFAULT 0,
  ReStatus TINYINT DEFAULT 0,
  UserID INTEGER DEFAULT 0,
  ReJahr INTEGER DEFAULT 0,
  MwSt_Kennung TEXT(50),
  UmsatzSignatur TEXT(255),
  UmBruttoVollMwSt CURRENCY DEFAULT 0,
  UmBruttoRedMwSt CURRENCY DEFAULT 0,
  UmNettoVollMwSt CURRENCY DEFAULT 0,
  UmNettoRedMwSt CURRENCY DEFAULT 0,
  UmsatzNullMwSt CURRENCY DEFAULT 0,
  UmsatzArt INTEGER DEFAULT 0,
  KassenID TEXT(50),
  SignArt TINYINT DEFAULT 0,
  TresorSaveTime DATETIME,
  TaxBelegID INTEGER DEFAULT 0
);
CREATE INDEX tblUmsatz_Rechnungsdatum ON tblUmsatz (Rechnungsdatum);

CREATE TABLE tblUmsatz_Detail (
  U_ID TEXT(50),
  BarCode TEXT(50),
  Artikelbezeichnung TEXT(255),
  Menge DOUBLE DEFAULT 0,
  MwSt_Satz INTEGER DEFAULT 0,
  EPBrutto CURRENCY DEFAULT 0,
  Artikel_ID INTEGER DEFAULT 0,
  GesamtNetto CURRENCY DEFAULT 0,
  GesamtBrutto CURRENCY DEFAULT 0,
  Rabatt_DM CURRENCY DEFAULT 0,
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
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT,
  CONSTRAINT RS_tblUmsatztblUmsatz_Detail FOREIGN KEY (U_ID) REFERENCES tblUmsatz (Umsatz_ID) ON DELETE CASCADE
);
CREATE INDEX tblUmsatz_Detail_U_ID ON tblUmsatz_Detail (U_ID);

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
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT,
  CONSTRAINT RS_tblUmsatztblUmsatz_ReDetails FOREIGN KEY (U_ID) REFERENCES tblUmsatz (Umsatz_ID) ON DELETE CASCADE
);
CREATE INDEX tblUmsatz_ReDetails_U_ID ON tblUmsatz_ReDetails (U_ID);

CREATE TABLE tblOffeneRechnungen (
  Offene_ID TEXT(50) PRIMARY KEY,
  RechnungsNr TEXT(30),
  Kunden_ID INTEGER DEFAULT 0,
  Rechnungsdatum DATETIME,
  FaelligDatum DATETIME,
  Betrag CURRENCY DEFAULT 0
);

CREATE TABLE tblOffeneReArtikel (
  Off_ID TEXT(50),
  Artikelbezeichnung TEXT(255),
  Menge DOUBLE DEFAULT 0,
  GesamtBrutto CURRENCY DEFAULT 0,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT,
  CONSTRAINT RS_tblOffeneRechnungenOffeneArtikel FOREIGN KEY (Off_ID) REFERENCES tblOffeneRechnungen (Offene_ID) ON DELETE CASCADE
);
CREATE INDEX tblOffeneReArtikel_Off_ID ON tblOffeneReArtikel (Off_ID);

CREATE TABLE tblBezahlteRechnungen (
  ID_Offen TEXT(50),
  Zahldatum DATETIME,
  Betrag CURRENCY DEFAULT 0,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT,
  CONSTRAINT RS_tblOffeneRechnungenBezahlteRechnung FOREIGN KEY (ID_Offen) REFERENCES tblOffeneRechnungen (Offene_ID) ON DELETE CASCADE
);
CREATE INDEX tblBezahlteRechnungen_ID_Offen ON tblBezahlteRechnungen (ID_Offen);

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
  TID TEXT(25) PRIMARY KEY,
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
  TAIndex INTEGER DEFAULT 0
);
