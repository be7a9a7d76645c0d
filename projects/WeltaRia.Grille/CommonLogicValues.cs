namespace WeltaRia
{
    /// <summary>The shared logic a question or dimension takes part in.</summary>
    public enum CommonLogicValues
    {
        None,
        Empty
    }
}
