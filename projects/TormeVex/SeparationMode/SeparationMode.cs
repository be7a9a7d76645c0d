namespace TormeVex.SeparationMode
{
    /// <summary>How far the client and the manufacturing system are kept apart (the SeparationMode setting);
    /// the configuration file stores it as its number.</summary>
    public enum SeparationMode
    {
        SingleQuoting,
        SeparateAtTactical
    }
}
