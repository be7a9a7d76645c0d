using System.Collections.Generic;

namespace TormeVex.NameValue
{
    /// <summary>A list of names with their GUIDs.</summary>
    public class NameGUIDList : List<NameGUID>
    {
    }
}
