using System;

namespace WeltaRia
{
    /// <summary>
    /// Creates the script objects of the product knowledge (PK) DLLs by type name: "window",
    /// "windowset", "parametric", "grillepattern", "grilleapp" and "pklibrary" by ID and moniker;
    /// "grilleengine" and "mullwindowgroup" by ID; "library", "common" and "windowgroup" by brand
    /// alone. An unknown type gives null.
    /// </summary>
    public interface IASIClassFactory
    {
        object GetObject(string Type, string ID, string Moniker, int BrandID);

        object GetObject(string Type, string ID, int BrandID);

        /// <summary>A window group that fails to load is handed back in FailedException, with null.</summary>
        object GetObject(string Type, int BrandID, out Exception FailedException);

        object GetObject(string Type, int BrandID);
    }
}
