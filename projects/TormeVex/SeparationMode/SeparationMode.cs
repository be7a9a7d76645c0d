namespace TormeVex.SeparationMode
{
    /// <summary>How far the client and the manufacturing system are kept apart (the SeparationMode setting).</summary>
    public enum SeparationMode
    {
        None,
        SeparateAtTactical
    }
}
