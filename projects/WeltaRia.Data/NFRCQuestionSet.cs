using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>The NFRC fields a lookup matches on, as a cache key.</summary>
    public class NFRCQuestionSet
    {
    }
}
