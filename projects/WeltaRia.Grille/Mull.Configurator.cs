namespace WeltaRia
{
    public partial class Mull
    {
        /// <summary>The mull's box before the group was drawn again (a series change carries it to the new mull).</summary>
        public ZALDETIA.Controls.RenderControl.ZALDETIARectangleF PreviousBox { get; set; }
    }
}
