using System.Collections.Generic;

namespace TormeVex.Preferences
{
    public partial class clsPreferencesList
    {
        /// <summary>The preferences that hold for the brand: its own and those of no brand.</summary>
        public clsPreferencesList FilterMe(int BrandID)
        {
            return GetByBrandID(new List<int> { BrandID }, true);
        }
    }
}
