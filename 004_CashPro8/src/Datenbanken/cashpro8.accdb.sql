-- cashpro8.accdb: the Access front end; the launcher only finds, compacts and starts it.
PRAGMA user_version = 0;
