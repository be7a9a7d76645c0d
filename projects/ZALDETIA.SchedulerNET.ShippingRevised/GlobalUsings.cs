// 013's trailer screen names the scheduling model's Truck without its namespace.
global using Truck = TormeVex.Scheduling.Truck;
