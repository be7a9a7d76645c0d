namespace WeltaRiaEditor
{
    /// <summary>
    /// The editor's start-up texts the BOM Generator's start hands to PKToolsStartupHelper, read as
    /// WeltaRiaEditor.Strings (the editor screens' Strings, which the editor's start reads, is internal
    /// to them). No given file holds their wording.
    /// </summary>
    internal static class Strings
    {
        internal const string MustRunFromClientDirectory = "This program must be run from the client folder.";
        internal const string WaitForAutoloader = "The Autoloader is updating the client folder. Please wait until it has finished.";
        internal const string RunningTerminalServicesStartupProcessing = "Preparing your profile";
        internal const string TerminalServicesStartupFailureMessage = "The terminal services start-up failed.";
        internal const string MissingAutoloader = "The Autoloader could not be found in the client folder.";
    }
}
