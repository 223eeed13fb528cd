-- DatUmsatz_be.mdb: the front end's sales backend, whose sales the vault's update steps compare and copy.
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
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);
CREATE INDEX tblUmsatz_Detail_U_ID ON tblUmsatz_Detail (U_ID);

CREATE TABLE tblTagesumsatz (
  Umsatz_ID TEXT(50) PRIMARY KEY,
  RechnungsNr TEXT(30),
  Rechnungsdatum DATETIME,
  UmBruttoVollMwSt CURRENCY DEFAULT 0,
  UmBruttoRedMwSt CURRENCY DEFAULT 0,
  UmNettoVollMwSt CURRENCY DEFAULT 0,
  UmNettoRedMwSt CURRENCY DEFAULT 0,
  UmsatzNullMwSt CURRENCY DEFAULT 0
);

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
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);

CREATE TABLE tblOffeneRechnungen (
  Offene_ID TEXT(50) PRIMARY KEY
);

CREATE TABLE tblOffeneReArtikel (
  Off_ID TEXT(50)
);

CREATE TABLE tblBezahlteRechnungen (
  ID_Offen TEXT(50)
);
