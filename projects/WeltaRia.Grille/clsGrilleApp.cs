using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>The generic grille application, used when the PK has no class for one.</summary>
    public class clsGrilleApp : AGrilleApp
    {
        public override void Initialize()
        {
        }
    }
}
