namespace WeltaRia
{
    public partial class AWindowset
    {
        /// <summary>True when one of the windowset's mulls aligns its units with another unit's (an aligned-with mull).</summary>
        public bool HasAlignedWithMulls()
        {
            return mulls.Exists(m => m.MullType == MullTypes.AlignedWith);
        }
    }
}
