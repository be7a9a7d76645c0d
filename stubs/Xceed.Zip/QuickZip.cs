// Stand-in for Xceed Zip (stubs/Xceed.Zip): the library checks the licence key its callers set, and
// no key can be had here, so, as a licence check's stand-in, it always refuses: nothing is unzipped.
using System;

namespace Xceed.Zip
{
    public static class QuickZip
    {
        /// <summary>Refuses: the licence key set in Licenser.LicenseKey is not a valid one.</summary>
        public static void Unzip(string zipFileName, string destinationFolder, bool replaceExisting, bool recursive, bool preservePaths, params string[] filesToUnzip)
        {
            throw new InvalidOperationException("Xceed Zip: the licence key '" + Licenser.LicenseKey + "' is not valid; " + zipFileName + " is not unzipped.");
        }
    }
}
