-- DatInventur_be.mdb: the inventory backend; the launcher only compacts and backs it up.
PRAGMA user_version = 0;
