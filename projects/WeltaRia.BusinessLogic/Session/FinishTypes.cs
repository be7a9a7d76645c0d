namespace WeltaRia.BusinessLogic
{
    /// <summary>How a line is finished: what the session does once the line is written.</summary>
    public enum FinishTypes
    {
        FinishAndExit,
        FinishAndNext,
        FinishAndNew,
        FinishAndCopy,
        Accept = FinishAndExit, AcceptAndNext = FinishAndNext, AcceptAndCopy = FinishAndCopy,
        LINE_ITEM,
    }
}
