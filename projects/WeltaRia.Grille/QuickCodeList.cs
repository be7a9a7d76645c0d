using System;
using System.Collections;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>Quick codes.</summary>
    public class QuickCodeList : ZALDETIAArrayList3
    {
    }
}
