using System.Windows.Forms;

namespace TrackPointMaintenance
{
    /// <summary>The mass maintenance's data access: reads and writes the TrackPoint tables.</summary>
    public class TrackPointMaintenanceDataAccess
    {
    }

    /// <summary>The mass maintenance's tabs, as its errors name them.</summary>
    public enum TrackPointMaintenanceTabs
    {
        ItemMasters,
        Branches,
        ItemGroups,
        ItemLocations,
        ParadigmPlusParts,
        StandardCosts,
        UnitsOfMeasure,
        Vendors,
        VendorPartLocations,
        ParentBranches
    }

    /// <summary>Asks the mass maintenance to export its data to the database again.</summary>
    public delegate void RetryDatabaseExport();

    /// <summary>The branches tab.</summary>
    public class BranchesControl : UserControl { }

    /// <summary>The item masters tab.</summary>
    public class ItemMastersControl : UserControl { }
}
