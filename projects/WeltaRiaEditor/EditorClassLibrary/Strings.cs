using System.Resources;

namespace WeltaRiaEditor.EditorClassLibrary.Resources
{
    /// <summary>
    /// The editor class library's strings (EditorClassLibrary/Strings.resx): the texts the global preferences generator's
    /// LockUIExtensions reads, as a resource class reads them.
    /// </summary>
    public class Strings
    {
        private static readonly ResourceManager resourceMan =
            new ResourceManager("WeltaRiaEditor.EditorClassLibrary.Resources.Strings", typeof(Strings).Assembly);

        public static string LockFailed { get { return resourceMan.GetString("LockFailed"); } }
        public static string TopLevelOverrideMessage { get { return resourceMan.GetString("TopLevelOverrideMessage"); } }
        public static string NonUserSpecificHandledErrorLockInfo { get { return resourceMan.GetString("NonUserSpecificHandledErrorLockInfo"); } }
        public static string UserSpecificHandledErrorLockInfo { get { return resourceMan.GetString("UserSpecificHandledErrorLockInfo"); } }
        public static string UnHandledErrorLockInfo { get { return resourceMan.GetString("UnHandledErrorLockInfo"); } }
    }
}
