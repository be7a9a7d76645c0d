// The scheduler's tracking window reads sales orders and shipments (its own model) through TrackingDataAccess's query.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ZALDETIA.SchedulerNET")]
