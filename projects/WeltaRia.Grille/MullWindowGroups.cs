using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>The mull window groups of a window set.</summary>
    public class MullWindowGroups
    {
    }
}
