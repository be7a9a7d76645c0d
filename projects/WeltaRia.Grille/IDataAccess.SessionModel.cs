using System.Collections.Generic;
using TormeVex.Preferences;

namespace WeltaRia.Data
{
    public partial interface IDataAccess
    {
        /// <summary>The preferences stored for the brands.</summary>
        clsPreferencesList GetPreferences(List<int> Brands);
    }
}
