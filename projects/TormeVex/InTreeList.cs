using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The product categories of a catalog level, as tree objects.</summary>
    public class InTreeList : System.Collections.Generic.List<object>
    {
    }
}
