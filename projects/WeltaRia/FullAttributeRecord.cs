using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>One attribute record of a product group: its three keys, value and dates.</summary>
    public class FullAttributeRecord
    {
    }
}
