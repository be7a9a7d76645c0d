using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The bars of a grille pattern.</summary>
    public class GrilleBarList : List<GrilleBar>
    {
    }
}
