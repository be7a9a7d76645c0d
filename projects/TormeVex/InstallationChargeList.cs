/*
 * A plain list of installation charges with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class InstallationChargeList : List<InstallationCharge>
    {
    }
}
