namespace WeltaRia
{
    /// <summary>The tip-to-tip measurements a unit can be entered by.</summary>
    public enum TipToTipTypes
    {
        TipToTipRO,
        TipToTipMasonry,
        TipToTipBrickMould,
        TipToTipInsideJamb,
        TipToTipGlass,
        TipToTipSashOpening,
        TipToTipScreen,
        TipToTipGrille,
        TipToTipCallSize,
        TipToTipUpperSashOnly,
        TipToTipLowerSashOnly,
        TransomHeight,
        CustomTipToTip1,
        CustomTipToTip2
    }
}
