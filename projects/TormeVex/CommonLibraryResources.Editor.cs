using System.Resources;

namespace CommonLibraryResources
{
    public static partial class Strings
    {
        /// <summary>
        /// The library's string resources (CommonLibraryResources.Editor.resx), where the editor's rule
        /// descriptions look up enum display names (EnumUIStaticLibrary.GetLocalizedName).
        /// </summary>
        public static ResourceManager ResourceManager { get; } = new ResourceManager("CommonLibraryResources.Strings", typeof(Strings).Assembly);
    }
}
