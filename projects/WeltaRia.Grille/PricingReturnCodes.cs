namespace WeltaRia.Data
{
    /// <summary>How a dimensional price lookup rounds the width and height to the table's rows, and what it found.</summary>
    public enum PricingReturnCodes
    {
        DontRound,
        RoundHeight,
        RoundWidth,
        RoundBoth,
        NOTFOUND,
        ROUNDUP_WIDTH_PRIORITY,
        ROUNDUP_HEIGHT_PRIORITY,
        BESTFIT_HEIGHT_PRIORITY,
        BESTFIT_WIDTH_PRIORITY,
        NOROUND,
        FIT,
        UPWITHBESTFITMATCH,
        SmallestWidthAndHeight,
        NotLargerThanNextLargest,
        NotFoundInTable,
        ExactWidthAndHeight,
        WdsAndHeightNotLargerThanInput,
        Limitation,
        BestFitMatch,
        NotFound
    }
}
