namespace WeltaRia
{
    /// <summary>One bar of a grille pattern.</summary>
    public class GrilleBar
    {
        public GrilleBarTypes GrilleBarType { get; set; }

        public GrilleBar()
        {
        }

        public GrilleBar(GrilleBarTypes GrilleBarType)
        {
            this.GrilleBarType = GrilleBarType;
        }
    }
}
