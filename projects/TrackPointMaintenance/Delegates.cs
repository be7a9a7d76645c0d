namespace TrackPointMaintenance
{
    /// <summary>Raised by the error form's retry: runs the export to the database again.</summary>
    public delegate void RetryDatabaseExport();

    /// <summary>Raised by the branches tab to add item locations for the branches it names.</summary>
    public delegate void AddItemLocationsHandler(object sender, AddItemLocationsEventArgs e);

    /// <summary>The tabs of the mass maintenance screen whose data errors are reported.</summary>
    public enum TrackPointMaintenanceTabs
    {
        ItemLocations,
        VendorPartLocations,
        UnitsOfMeasure,
        StandardCosts,
        ParadigmPlusParts
    }
}
