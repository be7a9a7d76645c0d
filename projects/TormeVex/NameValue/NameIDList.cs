using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex.ProductGroups;

namespace TormeVex.NameValue
{
    /// <summary>Names with their integer IDs.</summary>
    public class NameIDList : System.Collections.Generic.List<NameID>
    {
    }
}
