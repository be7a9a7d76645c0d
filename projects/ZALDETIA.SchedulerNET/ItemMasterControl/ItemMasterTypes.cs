using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A user's scanning preferences of one kind.</summary>
    public class ScanPreferencesList : List<ScanPreferences> { }
}

namespace ZALDETIA.TransactionControl
{
    /// <summary>Asks the inventory screen to show the journal of the item master alone.</summary>
    public delegate void ToggleItemMasterEventHandler(int ItemID);

    /// <summary>Asks the inventory screen to show the journal of the item in all locations.</summary>
    public delegate void ToggleAllLocationsEventHandler(int ItemID);
}
