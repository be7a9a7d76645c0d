using System;

namespace ZALDETIA.User
{
    public partial class clsUser
    {
        /// <summary>The machine the user signed in from, which the scheduler records with what it changes (Guid.Empty when not known).</summary>
        public Guid MachineID { get; set; }
    }
}
