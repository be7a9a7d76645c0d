namespace WeltaRia.BusinessLogic
{
    /// <summary>What applying a quick code came to: done, not valid, or a normal code whose layout answers are applied next.</summary>
    public enum PerformQuickCodeResult
    {
        OK,
        InvalidQuickCode,
        NormalQuickCode,
    }
}
