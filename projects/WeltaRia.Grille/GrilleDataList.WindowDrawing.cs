using System.Collections;

namespace WeltaRia
{
    /// <summary>The grille data a glass holds, which the window drawing keeps over a redraw.</summary>
    public class GrilleDataList : ArrayList
    {
    }

    public partial class Glass
    {
        public GrilleDataList GrilleData { get; } = new GrilleDataList();
    }
}
