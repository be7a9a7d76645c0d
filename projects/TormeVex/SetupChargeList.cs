using System.Collections.Generic;

namespace TormeVex
{
    public class SetupChargeList : List<SetupCharge>
    {
    }
}
