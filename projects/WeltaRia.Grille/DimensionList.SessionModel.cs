namespace WeltaRia
{
    public partial class DimensionList
    {
        /// <summary>A list of copies of the dimensions, so that changing one leaves this list as it was.</summary>
        public DimensionList Clone()
        {
            DimensionList copy = new DimensionList();
            foreach (Dimension dimension in this)
                copy.Add((Dimension)dimension.Clone());
            return copy;
        }
    }
}
