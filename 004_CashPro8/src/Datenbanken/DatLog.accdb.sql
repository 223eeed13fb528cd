-- DatLog.accdb: the logs (FenlaVex TresorLog), at the state after the last update step.
-- Column types as the Access stand-in reads them; an Access index <name> on table <t> is the SQLite index <t>_<name>.
CREATE TABLE tblLogProtokoll (
  LogTime DATETIME,
  PCKennung TEXT(50),
  UserName TEXT(50),
  ProgFunktion TEXT(100),
  LogInfo LONGTEXT,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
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

CREATE TABLE tblKassSicherheit (
  LogTime DATETIME,
  PCID TEXT(50),
  UserName TEXT(50),
  Bemerkung LONGTEXT,
  TSE_ID INTEGER DEFAULT 0,
  TSE_StartTrans DATETIME,
  TSE_FinishTrans DATETIME,
  TSE_Signatur TEXT(100),
  TSE_SignaturCounter INTEGER DEFAULT 0,
  TSE_TransaktionsNr INTEGER DEFAULT 0,
  TSE_Error TEXT(200),
  TSE_ProcessTypeID TINYINT DEFAULT 0,
  TSE_ProcessData LONGTEXT,
  TransaktionstypID TINYINT DEFAULT 0,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);

CREATE TABLE tblLogTSE (
  LogTime DATETIME,
  UserName TEXT(50),
  PCID TEXT(50),
  LogInfo LONGTEXT,
  ProgFunction TEXT(100),
  ProcessTypeID TINYINT DEFAULT 0,
  ProcessData LONGTEXT,
  TSE_ID INTEGER DEFAULT 0,
  TSE_StartTrans DATETIME,
  TSE_FinishTrans DATETIME,
  TSE_Signatur TEXT(100),
  TSE_SigCounter INTEGER DEFAULT 0,
  TSE_TransactionNo INTEGER DEFAULT 0,
  TSE_Error TEXT(200),
  TSE_SerialNumber TEXT(100),
  KassenID TEXT(50),
  TransaktionsTypID TINYINT DEFAULT 0,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);

CREATE TABLE tblLogTSEOut (
  TSEID INTEGER DEFAULT 0,
  SerialNumber TEXT(100),
  UniqueID TEXT(100),
  PublicKey TEXT(200),
  OutTime DATETIME,
  OutGrund TEXT(250),
  OutProgFunction TEXT(250),
  KassenID TEXT(50),
  UserName TEXT(100),
  TSEOnTime DATETIME,
  LfdID INTEGER PRIMARY KEY AUTOINCREMENT
);
CREATE INDEX tblLogTSEOut_KassenID ON tblLogTSEOut (KassenID);
