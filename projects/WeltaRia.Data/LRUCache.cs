using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>A cache of values by key that keeps the most recently used.</summary>
    public class LRUCache<T>
    {
    }
}
