namespace WeltaRia
{
    /// <summary>Whether a mull's option was answered by the user (the 0 or 1 a mull's XML keeps), as WeltaRia.PKLibrary.Derived names it.</summary>
    public enum MullCustomAnswer
    {
        No,
        Yes
    }
}
