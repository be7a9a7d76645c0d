// Stand-in for the maker's binary-diff library ZALDETIABinaryDiff (not served): applies a PK patch through Windows' msdelta.dll.
using System;
using System.Runtime.InteropServices;

namespace ZALDETIABinaryDiff
{
    /// <summary>
    /// Stand-in: applies a delta made by Windows' MSDelta (msdelta.dll ApplyDeltaW) to a file.
    /// Where msdelta.dll is missing (Mono) the patch fails and ErrorNumber says why.
    /// </summary>
    public class MSDelta
    {
        private const long DELTA_FLAG_NONE = 0;

        [DllImport("msdelta.dll", CharSet = CharSet.Unicode, SetLastError = true)]
        private static extern bool ApplyDeltaW(long applyFlags, string sourceName, string deltaName, string targetName);

        /// <summary>The Win32 error of the last failed patch; -1 where msdelta.dll can't be loaded.</summary>
        public int ErrorNumber { get; private set; }

        public bool ApplyPatch(string sourceFile, string patchFile, string targetFile)
        {
            try
            {
                if (ApplyDeltaW(DELTA_FLAG_NONE, sourceFile, patchFile, targetFile))
                    return true;
                ErrorNumber = Marshal.GetLastWin32Error();
            }
            catch (DllNotFoundException)
            {
                ErrorNumber = -1;
            }
            return false;
        }
    }
}
