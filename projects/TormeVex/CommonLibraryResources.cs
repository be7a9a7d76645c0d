/*
 * Adds two fixed English texts to the shared Strings class, returned as constants rather than
 * looked up in resources.
 */
namespace CommonLibraryResources
{
    /// <summary>The shared library's texts.</summary>
    public static partial class Strings
    {
        public static string NotFoundUser
        {
            get { return "User not found"; }
        }

        public static string WebBraberenMachineName
        {
            get { return "Web Braberen Machine"; }
        }
    }
}
