// ZALDETIA.SchedulerNET's ManufacturingDataArchiveLogic names the archive entry of ZALDETIA.RemoteDataAccessSQL without its namespace.
global using TableToArchive = ZALDETIA.RemoteDataAccessSQL.TableToArchive;
// ZALDETIA.SchedulerNET's load-to-shipment scan names the scheduling model's AssemblySequence without its namespace.
global using AssemblySequence = TormeVex.Scheduling.AssemblySequence;
// ZALDETIA.SchedulerNET's status report names ReportingShared's ReportingHelper without its namespace.
global using ReportingHelper = ReportingShared.ReportingHelper;
