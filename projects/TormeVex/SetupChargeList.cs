using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class SetupChargeList : List<SetupCharge>
    {
        public bool HasCharge(string name)
        {
            return Exists(charge => charge.Name == name);
        }

    }
}
