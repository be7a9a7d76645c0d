using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>Quote workflows.</summary>
    public class QuoteWFInfoList : List<QuoteWFInfo>
    {
    }
}
