namespace WeltaRia
{
    public partial class AWindowset
    {
        /// <summary>Runs when a dimension of the windowset changes; a PK windowset class answers the dimensions that follow from it.</summary>
        public virtual void DimensionChangeLogic(Dimension ChangedDimension, Dimension OriginalDimension)
        {
        }

        /// <summary>The windowset's label on its drawing (its units' labels joined).</summary>
        public virtual string VisualIndicator { get; set; }
    }
}
