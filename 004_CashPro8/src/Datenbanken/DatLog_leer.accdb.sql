-- tmp\DatLog_leer.accdb: the empty log database that takes DatLog.accdb's place at the year change.
.read DatLog.accdb.sql
