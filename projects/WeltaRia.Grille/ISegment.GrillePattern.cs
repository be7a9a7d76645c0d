namespace WeltaRia
{
    public partial interface ISegment
    {
        /// <summary>The place of the outline's edge a piece was cut from (the grille bar routines set it).</summary>
        int Index { get; set; }
    }
}
