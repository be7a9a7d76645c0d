using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The grille patterns of a window.</summary>
    public class GrillePatternList : List<AGrillePattern>
    {

        /// <summary>Shows or hides the patterns of those GPIs.</summary>
        public void SetVisible(bool Visible, params int[] GPIs)
        {
            foreach (AGrillePattern pattern in this)
                if (System.Array.IndexOf(GPIs, pattern.GPI) >= 0)
                    pattern.Visible = Visible;
        }
    }
}
