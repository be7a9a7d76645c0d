namespace WeltaRia
{
    /// <summary>The shape of a unit (the product database's numbering).</summary>
    public enum WindowTypes
    {
        NotSet = 0,
        None
    }
}
