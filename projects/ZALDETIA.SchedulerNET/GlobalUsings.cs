// 104's ManufacturingDataArchiveLogic names the archive entry of part 173 (ZALDETIA.RemoteDataAccessSQL) without its namespace.
global using TableToArchive = ZALDETIA.RemoteDataAccessSQL.TableToArchive;
