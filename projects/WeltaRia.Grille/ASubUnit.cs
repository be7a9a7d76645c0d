using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A unit inside a window (a sub-unit).</summary>
    public abstract class ASubUnit : AWindow
    {
    }
}
