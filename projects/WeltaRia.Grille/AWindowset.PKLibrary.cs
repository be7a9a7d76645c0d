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

        /// <summary>The windowset's mirror mulls are drawn.</summary>
        public bool MirrorMullsVisible { get; set; } = true;

        /// <summary>The width of the windowset's unit at that index.</summary>
        public float GetWidth(int Index)
        {
            return Windows[Index].Width;
        }

        /// <summary>The width of the windowset's mull at that index.</summary>
        public float GetVerticaMullWidth(int Index)
        {
            return mulls[Index].Width;
        }
    }
}
