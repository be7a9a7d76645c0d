using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>The generic common PK object of a brand, made when the PK has none.</summary>
    public class VSACommon : AVSACommon
    {
    }
}
