// VendorPartLocationsControl calls the scheduler's PurchaseLib without naming its namespace, which the project imported.
global using ZALDETIA.SchedulerNET;
