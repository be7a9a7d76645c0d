namespace WeltaRia
{
    public partial class Window
    {
        /// <summary>The sticky width the unit was loaded with ("stickywidth").</summary>
        public override bool StickyWidth
        {
            get { return bStickyWidth; }
            set { bStickyWidth = value; }
        }
    }
}
