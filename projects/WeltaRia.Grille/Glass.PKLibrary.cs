namespace WeltaRia
{
    public partial class Glass
    {
        public Glass()
        {
        }

        /// <summary>A new pane numbered glassNumber (1 for a window's first pane), as the lift-and-slide filters number a panel's glass.</summary>
        public Glass(int glassNumber)
        {
            GlassNumber = glassNumber;
        }
    }
}
