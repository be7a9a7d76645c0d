using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>The generic grille pattern, used when the PK has no class for one.</summary>
    public class clsGrillePattern : AGrillePattern
    {
        public override void Initialize()
        {
        }

        public override void ApplyLayout()
        {
        }
    }
}
