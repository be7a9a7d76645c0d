namespace WeltaRia
{
    public abstract partial class AVSACommon
    {
        /// <summary>
        /// The frame dimensions from the tip-to-tip ones (paired by index): a PK common class
        /// takes its own offsets off; with none, the frame is the tip-to-tip size.
        /// </summary>
        public virtual void GetFrameFromTipToTip(DimensionList TipToTipDimensions, DimensionList FrameDimensions, TipToTipTypes TipToTipType, AWindowset Windowset)
        {
            CopyTipToTipToFrame(TipToTipDimensions, FrameDimensions);
        }

        internal static void CopyTipToTipToFrame(DimensionList TipToTipDimensions, DimensionList FrameDimensions)
        {
            for (int i = 0; i < TipToTipDimensions.Count && i < FrameDimensions.Count; i++)
                if (FrameDimensions[i] != null)
                    FrameDimensions[i].Value = TipToTipDimensions[i].Value;
        }
    }
}
