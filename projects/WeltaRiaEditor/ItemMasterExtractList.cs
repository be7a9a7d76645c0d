using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRiaEditor
{
    /// <summary>The item master extracts of one item group (ItemGroupExtract).</summary>
    public class ItemMasterExtractList : List<ItemMasterExtract>
    {
    }
}
