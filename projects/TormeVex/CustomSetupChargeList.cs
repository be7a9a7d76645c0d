/*
 * A list of setup charge records with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class CustomSetupChargeList : List<CustomSetupCharge>
    {
    }
}
