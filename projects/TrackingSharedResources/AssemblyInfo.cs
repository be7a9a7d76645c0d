using System.Runtime.CompilerServices;

// Strings is internal; the ZALDETIA.TrackingShared controls read their texts through it.
[assembly: InternalsVisibleTo("ZALDETIA.TrackingShared")]
