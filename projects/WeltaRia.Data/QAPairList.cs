using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>Question and answer pairs.</summary>
    public class QAPairList : System.Collections.Generic.List<QAPair>
    {
    }
}
