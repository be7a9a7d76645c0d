using System.Collections.Generic;

namespace TormeVex.NameValue
{
    /// <summary>Names with their integer IDs.</summary>
    public partial class NameIDList : System.Collections.Generic.List<NameID>
    {
    }
}
