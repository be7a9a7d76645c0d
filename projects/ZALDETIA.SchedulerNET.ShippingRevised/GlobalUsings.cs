// The trailer screen names the scheduling model's Truck without its namespace.
global using Truck = TormeVex.Scheduling.Truck;
// The packing slip takes the search's status choice, which the scheduler holds with the invoice search (ZALDETIA.SchedulerNET).
global using StatusSearch = ZALDETIA.SchedulerNET.Invoicing.StatusSearch;
// The report selection and packing slip call ReportingShared's ReportingHelper without its namespace.
global using ReportingHelper = ReportingShared.ReportingHelper;
// The shipment details name the scheduler's configuration under a Configuration namespace, which no given file holds.
global using Configuration = ZALDETIA.SchedulerNET;
