// The capacity screen (MainCapacityControl) names the shared library's namespace under its other name, CommonLibrary (CommonLibrary.ZALDETIABox),
// as ZALDETIA.SchedulerNET's files do, and the scheduling model's AssemblySequence (TormeVex's, which TrackingShared's extends).
global using CommonLibrary = TormeVex;
global using AssemblySequence = TormeVex.Scheduling.AssemblySequence;
