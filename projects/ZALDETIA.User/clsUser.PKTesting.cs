using System.Collections.Generic;

namespace ZALDETIA.User
{
    public partial class clsUser
    {
        /// <summary>The brands the user may work with (user management fills it from the user's brands).</summary>
        public List<int> BrandIDs { get; set; }
    }
}
