using System.Collections.Generic;

namespace TormeVex
{
    public class VendorLimitedInfoList : List<VendorLimitedInfo>
    {
    }
}
