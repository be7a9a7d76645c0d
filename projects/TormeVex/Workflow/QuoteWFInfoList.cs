using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>Quote workflows.</summary>
    public partial class QuoteWFInfoList : List<QuoteWFInfo>
    {
    }
}
