namespace WeltaRia.Data
{
    /// <summary>How a dimensional price lookup rounds the width and height to the table's rows, and what it found.</summary>
    public enum PricingReturnCodes
    {
        ExactWidthAndHeight,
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
        DontRound = ExactWidthAndHeight,  // one value: an exact width and height is no rounding ("=" both); declared last, so that Mono prints it
        WdsAndHeightNotLargerThanInput = NotFoundInTable + 2,  // the numbers after it stay
        Limitation,
        BestFitMatch,
        NotFound
    }
}
