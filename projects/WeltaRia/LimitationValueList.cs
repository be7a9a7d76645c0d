using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The limitation values of a series, product type and shape.</summary>
    public class LimitationValueList : List<LimitationValue>
    {
    }
}
