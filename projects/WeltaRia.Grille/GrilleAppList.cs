using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The grille applications of a window.</summary>
    public class GrilleAppList : List<AGrilleApp>
    {

        /// <summary>Shows or hides the grille applications of those GAIs.</summary>
        public void SetVisible(bool Visible, params int[] GAIs)
        {
            foreach (AGrilleApp app in this)
                if (System.Array.IndexOf(GAIs, app.GAI) >= 0)
                    app.Visible = Visible;
        }
    }
}
