// 104's ManufacturingDataArchiveLogic names the archive entry of part 173 (ZALDETIA.RemoteDataAccessSQL) without its namespace.
global using TableToArchive = ZALDETIA.RemoteDataAccessSQL.TableToArchive;
// 283's load-to-shipment scan names the scheduling model's AssemblySequence without its namespace.
global using AssemblySequence = TormeVex.Scheduling.AssemblySequence;
// 082's status report names 065's ReportingHelper without its namespace.
global using ReportingHelper = ReportingShared.ReportingHelper;
