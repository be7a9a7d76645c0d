using System.Collections.Generic;

namespace TormeVex
{
    public class InsuranceChargeList : List<InsuranceCharge>
    {
    }
}
