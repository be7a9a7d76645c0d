using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>The grille patterns of a window.</summary>
    public class GrillePatternList : List<AGrillePattern>
    {
    }
}
