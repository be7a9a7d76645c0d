namespace WeltaRia
{
    /// <summary>When the DEC view shows its data by default (stored as its number).</summary>
    public enum DecDefaultViewDataOptions
    {
        OnlyIfThereIsDecData = 0
    }
}
