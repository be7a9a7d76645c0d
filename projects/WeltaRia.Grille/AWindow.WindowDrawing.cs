namespace WeltaRia
{
    public abstract partial class AWindow
    {
        /// <summary>Draws the grille pattern's bars again, each through PK library 220's window drawing.</summary>
        public void DrawGrilleBars()
        {
            if (Grillepattern == null || LibraryObject == null)
                return;
            foreach (GrilleBar bar in Grillepattern.GrilleBars)
                LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawGrilleBar", bar, Grilleapp, Grillepattern);
        }
    }
}
