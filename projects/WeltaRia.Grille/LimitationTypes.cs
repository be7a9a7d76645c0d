namespace WeltaRia
{
    /// <summary>The kinds of limitation value.</summary>
    public enum LimitationTypes
    {
    }
}
