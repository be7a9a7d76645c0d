using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The limitations of a unit, window set or group.</summary>
    public partial class LimitationList : List<Limitations>
    {
    }
}
