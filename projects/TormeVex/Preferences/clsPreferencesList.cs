using System;
using System.Collections.Generic;

namespace TormeVex.Preferences
{
    /// <summary>A list of configurator preferences, as a quote or a contact holds them.</summary>
    public partial class clsPreferencesList : System.Collections.Generic.List<clsPreferences>
    {
        /// <summary>The preferences under the header, without regard to case.</summary>
        public clsPreferencesList GetByHeaderName(string headerName)
        {
            clsPreferencesList result = new clsPreferencesList();
            result.AddRange(FindAll(p => string.Equals(p.HeaderName, headerName, StringComparison.OrdinalIgnoreCase)));
            return result;
        }

        /// <summary>The preferences of the brands; with includeAllBrands also those of no brand (0).</summary>
        public clsPreferencesList GetByBrandID(List<int> brandIDs, bool includeAllBrands)
        {
            clsPreferencesList result = new clsPreferencesList();
            result.AddRange(FindAll(p => brandIDs.Contains(p.BrandID) || (includeAllBrands && p.BrandID == 0)));
            return result;
        }
    }
}
