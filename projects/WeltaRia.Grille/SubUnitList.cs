using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>Sub-units of a unit (sashes, glass, panels...).</summary>
    public class SubUnitList : List<AWindow>
    {
    }
}
