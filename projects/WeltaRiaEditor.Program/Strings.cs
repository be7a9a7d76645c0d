namespace WeltaRiaEditor
{
    /// <summary>
    /// The editor program's own texts: what WeltaRiaEditor's start hands to PKToolsStartupHelper and what
    /// FormMain says (the editor screens' Strings is internal to them). Their wording is written here.
    /// </summary>
    internal static class Strings
    {
        internal const string ApplicationName = "PK Tools Editor";
        internal const string MustRunFromClientDirectory = "This program must be run from the client folder.";
        internal const string WaitForAutoloader = "The Autoloader is updating the client folder. Please wait until it has finished.";
        internal const string RunningTerminalServicesStartupProcessing = "Preparing your profile";
        internal const string TerminalServicesStartupFailureMessage = "The terminal services start-up failed.";
        internal const string MissingAutoloader = "The Autoloader could not be found in the client folder.";
        internal const string ScreenNotAvailable = "The screen \"{0}\" is not available.";
        internal const string CreateLocal = "Create Local Database";
        internal const string ToolNotFound = "{0} was not found in the client folder.";
        internal const string SelectWindowSet = "Select a window set first.";
        internal const string ConfirmDeleteWindowSet = "Delete the window set \"{0}\"?";
        internal const string ConfirmDeleteWindow = "Delete the window \"{0}\"?";
        // The drawing parameter lookups' caption where a column can't be removed (the BOM lookups' wording).
        internal const string RemoveColumnPopupCaption = "Remove Column";
    }
}
