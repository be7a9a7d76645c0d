namespace TormeVex
{
    /// <summary>The level of a message a configurator writes while it converts a line to another PK.</summary>
    public enum PKConversionErrorLevels
    {
        Information = 0,
        Warning = 1,
        Error = 2,
        Fatal,
        pkFatal = Fatal,
    }
}
