/*
 * A list type for StandardInstallationCharge entries that adds no members.
 */
using System.Collections.Generic;

namespace ZALDETIA.DealerIntegration.Framework
{
    public class StandardInstallationChargeList : List<StandardInstallationCharge>
    {
    }
}
