using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>The generic PK class library, made when the PK has none.</summary>
    public class VSAPKLibrary : AVSAPKLibrary
    {
    }
}
