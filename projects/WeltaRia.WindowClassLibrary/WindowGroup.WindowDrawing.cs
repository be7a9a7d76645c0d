using System.Collections;

namespace WeltaRia
{
    public partial class WindowGroup
    {
        /// <summary>
        /// The group drawn (its units draw themselves through the PK library): each unit's prime
        /// container, then the prime container of each bar of its grille pattern.
        /// </summary>
        private ArrayList GetDrawnPrimeContainers()
        {
            DrawMe();
            ArrayList containers = new ArrayList();
            foreach (AWindow window in GetAllWindows())
            {
                containers.Add(window.oPC);
                if (window.Grillepattern != null)
                {
                    foreach (GrilleBar bar in window.Grillepattern.GrilleBars)
                        containers.Add(bar.oPC);
                }
            }
            return containers;
        }
    }
}
