using System;
using System.Collections;

namespace TormeVex
{
    /// <summary>The untyped list the BOM and preference classes are built on.</summary>
    [Serializable]
    public class ZALDETIAArrayList : ArrayList
    {
    }
}
