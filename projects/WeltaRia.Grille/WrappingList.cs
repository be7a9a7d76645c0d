using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>Wrappings of a window group.</summary>
    public class WrappingList : List<AVSAWrapping>
    {
    }
}
