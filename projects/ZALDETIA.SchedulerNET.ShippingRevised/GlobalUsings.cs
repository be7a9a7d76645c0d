// 013's trailer screen names the scheduling model's Truck without its namespace.
global using Truck = TormeVex.Scheduling.Truck;
// 013's packing slip takes the search's status choice, which the scheduler holds with the invoice search (283).
global using StatusSearch = ZALDETIA.SchedulerNET.Invoicing.StatusSearch;
// 013's report selection and packing slip call 065's ReportingHelper without its namespace.
global using ReportingHelper = ReportingShared.ReportingHelper;
// 013's shipment details name the scheduler's configuration under a Configuration namespace, which no part holds.
global using Configuration = ZALDETIA.SchedulerNET;
