using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class SetupChargeList : List<SetupCharge>
    {
        /// <summary>The charge of that name; null when there is none.</summary>
        public SetupCharge this[string name]
        {
            get { return Find(charge => charge.Name == name); }
        }

        public bool HasCharge(string name)
        {
            return Exists(charge => charge.Name == name);
        }

    }
}
