namespace TormeVex.SeparationMode
{
    /// <summary>How quoting is split between sites; the configuration file stores it as its number.</summary>
    public enum SeparationMode
    {
        SingleQuoting,
        SeparateAtTactical
    }
}
