namespace WeltaRia
{
    /// <summary>
    /// The quoting program's window: the model's AWindow as the configurator makes it. Its
    /// serialization is part 112's Window.Serialization.cs.
    /// </summary>
    public partial class Window : AWindow
    {
        public int SeqID { get; set; }

        /// <summary>The grille application changed: the window's grille engine is laid out again.</summary>
        public override void GrilleAppChange()
        {
        }

        /// <summary>The grille pattern changed: the window's grille engine is laid out again.</summary>
        public override void GrillePatternChange()
        {
        }
    }
}
