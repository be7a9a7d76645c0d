using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The grille patterns of a window.</summary>
    public class GrillePatternList : List<AGrillePattern>
    {
    }
}
