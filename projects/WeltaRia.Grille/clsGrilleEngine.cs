using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Grille
{
    /// <summary>The generic grille engine, used when the PK has no class for one.</summary>
    public class clsGrilleEngine : AGrilleEngine
    {
    }
}
