// 013's trailer screen names the scheduling model's Truck without its namespace.
global using Truck = TormeVex.Scheduling.Truck;
// 013's packing slip takes the search's status choice, which the scheduler holds with the invoice search (283).
global using StatusSearch = ZALDETIA.SchedulerNET.Invoicing.StatusSearch;
