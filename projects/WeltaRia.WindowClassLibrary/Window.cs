namespace WeltaRia
{
    /// <summary>
    /// The quoting program's window: the model's AWindow as the configurator makes it. Its
    /// serialization is Window.Serialization.cs.
    /// </summary>
    public partial class Window : AWindow
    {
        public int SeqID { get; set; }

        /// <summary>A window starts with no sub-unit name: empty, as the PK library's sub-unit searches read it.</summary>
        public Window()
        {
            SubUnitName = string.Empty;
            SubUnitDisplayName = string.Empty;
        }

        /// <summary>Raised when the grille application changes: the window keeps nothing of its own to update.</summary>
        public override void GrilleAppChange()
        {
        }

        /// <summary>Raised when the grille pattern changes: the window keeps nothing of its own to update.</summary>
        public override void GrillePatternChange()
        {
        }
    }
}
