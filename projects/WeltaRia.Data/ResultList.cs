using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>The design-point results found for a window set and size.</summary>
    public class ResultList : List<Result>
    {
    }
}
