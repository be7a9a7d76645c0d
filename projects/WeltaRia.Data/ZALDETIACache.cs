using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>A cache of objects by integer key.</summary>
    public class ZALDETIACache
    {
    }
}
