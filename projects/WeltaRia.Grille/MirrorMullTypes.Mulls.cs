namespace WeltaRia
{
    /// <summary>The user's answer to a mull's mirror question (answer ID 1 is No).</summary>
    public enum MirrorMullTypes
    {
        NotSet,
        No,
        Yes
    }
}
