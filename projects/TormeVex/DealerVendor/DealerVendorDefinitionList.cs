using System.Collections.Generic;

namespace TormeVex.DealerVendor
{
    public class DealerVendorDefinitionList : List<DealerVendorDefinition>
    {
    }
}
