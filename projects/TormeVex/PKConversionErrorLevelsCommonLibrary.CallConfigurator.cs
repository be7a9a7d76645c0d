namespace TormeVex
{
    /// <summary>
    /// The levels of the messages in a configurator's changes XML as ConfiguratorUtilities writes and
    /// reads them; the same numbers as PKConversionErrorLevels.
    /// </summary>
    public enum PKConversionErrorLevelsCommonLibrary
    {
        Information = 0,
        Warning = 1,
        Error = 2,
    }
}
