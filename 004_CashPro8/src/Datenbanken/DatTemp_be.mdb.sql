-- DatTemp_be.mdb: who is logged in on which PC (written by the launcher's login).
CREATE TABLE tblNetzwerk_tmp (
  PCID TEXT(255),
  UserName TEXT(50),
  UserID INTEGER,
  LogStart BIT
);
