using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The grille applications of a window.</summary>
    public class GrilleAppList : List<AGrilleApp>
    {
    }
}
