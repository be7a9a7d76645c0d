using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The reason codes read from the server.</summary>
    public class ReasonCodeList : List<ReasonCode>
    {
    }
}
