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

        /// <summary>The unit's mulls are always mirrored ("allwaysmirror").</summary>
        public override bool AllwaysMirror
        {
            get { return bAllwaysMirror; }
            set { bAllwaysMirror = value; }
        }
    }
}
