using System;

namespace TormeVex
{
    /// <summary>The instructions of a part.</summary>
    [Serializable]
    public class MultilevelBomInstructionList : ZALDETIAArrayList
    {
    }
}
