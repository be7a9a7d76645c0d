using System;

namespace TormeVex
{
    /// <summary>The parts of an assembly.</summary>
    [Serializable]
    public class MultilevelBomPartList : ZALDETIAArrayList
    {
    }
}
