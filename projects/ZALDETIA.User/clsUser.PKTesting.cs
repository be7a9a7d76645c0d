using System.Collections.Generic;

namespace ZALDETIA.User
{
    public partial class clsUser
    {
        /// <summary>The brands the user may work with (the PK tools' start fills it where their brand filtering is on).</summary>
        public List<int> BrandIDs { get; set; }
    }
}
