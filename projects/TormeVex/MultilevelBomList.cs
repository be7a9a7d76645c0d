using System;

namespace TormeVex
{
    /// <summary>The top-level assemblies of a bill of materials.</summary>
    [Serializable]
    public class MultilevelBomList : ZALDETIAArrayList
    {
    }
}
