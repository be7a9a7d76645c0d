using System;
using System.IO;
using System.Runtime.InteropServices;

using Microsoft.Experimental.IO;

namespace FileUtilities
{
	#region FileCopy class

    /// <summary>
    /// This class provides access to the functions of the Windows API shell file
    /// copy, delete and move functions
    /// 
    /// Copying appears to work properly, but deletion is broken in certain conditions.
    /// </summary>
    public class FileCopy
    {
        #region "Constants"

        // MAX_PATH breakdown
        // 2 additional bytes for \\?\ prefix for long path support
        // 3 bytes for c:\ (drive and colon)
        // 256 bytes for subdirectories and filename, being discussed here:
        //     https://github.com/Microsoft/msbuild/issues/53
        //     https://blogs.msdn.microsoft.com/bclteam/2007/02/13/long-paths-in-net-part-1-of-3-kim-hamilton/
        internal const int MAX_PATH = 258;

        // Shell function wFunc values
        internal const int FO_MOVE = 0x0001;
        internal const int FO_COPY = 0x0002;
        internal const int FO_DELETE = 0x0003;
        internal const int FO_RENAME = 0x0004;

        // Wide String format values from winbase.h
        internal const uint FORMAT_MESSAGE_ALLOCATE_BUFFER = 0x00000100;
        internal const uint FORMAT_MESSAGE_IGNORE_INSERTS = 0x00000200;
        internal const uint FORMAT_MESSAGE_FROM_SYSTEM = 0x00001000;

        #endregion

        #region "Shell interop definitions"

        /// <summary>
        /// Values are the shell's FOF_* bits and are combined with bitwise OR into fFlags.
        /// </summary>
        private enum FO_Func : uint
        {
            FOF_ALLOWUNDO            = 0x0040,
            FOF_NOCONFIRMATION       = 0x0010,
            FOF_MULTIDESTFILES       = 0x0001,
            FOF_NOCONFIRMMKDIR       = 0x0200,
            FOF_NO_CONNECTED_ELEMENTS= 0x1000,
            FOF_NOCOPYSECURITYATTRIBS= 0x0800,
            FOF_NORECURSION          = 0x1000,
            FOF_NOERRORUI            = 0x0400,
            FOF_RENAMEONCOLLISION    = 0x0008,
            FOF_SILENT               = 0x0004,
            FOF_SIMPLEPROGRESS       = 0x0100,
            FOF_WANTMAPPINGHANDLE    = 0x0020,
            FOF_WANTNUKEWARNING      = 0x2000,
            FOF_FILESONLY            = 0x0080,
            FOF_NORECURSEREPARSE     = 0x8000
        }

        /// <summary>
        /// Field order and packing must match the native SHFILEOPSTRUCT. Reordering fields or
        /// changing Pack shifts the offsets the shell reads.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Auto)]
        private struct SHFILEOPSTRUCT 
        {
            public IntPtr hwnd;
            [MarshalAs(UnmanagedType.U4)]
			public int       wFunc;
            [MarshalAs(UnmanagedType.LPWStr)]
			public string    pFrom;
            [MarshalAs(UnmanagedType.LPWStr)]
			public string    pTo;
            /// <summary>
            /// The flags are 16 bits wide, so every combined FO_Func value is cast to ushort. The
            /// largest value used, 0x8000, still fits.
            /// </summary>
            public ushort    fFlags;
            [MarshalAs(UnmanagedType.Bool)]
			public bool      fAnyOperationsAborted;
            public IntPtr    hNameMappings;
            [MarshalAs(UnmanagedType.LPWStr)]
			public string    lpszProgressTitle;
        }

        /// <summary>
        /// The return value, not the last Win32 error, is what the callers test for success.
        /// </summary>
        [DllImport("shell32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        static extern int SHFileOperation([In] ref SHFILEOPSTRUCT lpFileOp);

        [DllImport("kernel32.dll")]
        static extern uint FormatMessage(
            uint dwFlags, 
            IntPtr lpSource, 
            uint dwMessageId, uint dwLanguageId, 
            [Out] System.Text.StringBuilder lpBuffer, 
            uint nSize, 
            IntPtr Arguments);

        [DllImport("Kernel32.dll", SetLastError = true)]
        static extern uint FormatMessage(
             uint dwFlags,
             IntPtr lpSource,
             uint dwMessageId,
             uint dwLanguageId,
             ref IntPtr lpBuffer,
             uint nSize,
             IntPtr pArguments);

        [DllImport("Kernel32.dll", SetLastError = true)]
        static extern uint FormatMessage(
             uint dwFlags,
             IntPtr lpSource,
             uint dwMessageId,
             uint dwLanguageId,
             ref IntPtr lpBuffer,
             uint nSize,
             string[] Arguments);

        /// <summary>
        /// Fills longPath and returns the length written, or the size needed when the buffer is too
        /// small.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Auto)]
        public static extern int GetLongPathName(
            [MarshalAs(UnmanagedType.LPTStr)] string path,
            [MarshalAs(UnmanagedType.LPTStr)] System.Text.StringBuilder longPath,
            int longPathLength);

        /// <summary>
        /// Same calling pattern as GetLongPathName, returning the short form of the path.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Auto)]
        public static extern int GetShortPathName(
            [MarshalAs(UnmanagedType.LPTStr)] string path,
            [MarshalAs(UnmanagedType.LPTStr)] System.Text.StringBuilder shortPath,
            int shortPathLength);

        #endregion

        /// <summary>
        /// Shared by every method, so two calls running at the same time overwrite each other's
        /// settings. Fields that a method does not set keep their last value: hwnd and
        /// lpszProgressTitle stay at their defaults, and pTo still holds the previous target during
        /// a delete, where the shell ignores it.
        /// </summary>
        private static SHFILEOPSTRUCT m_FileCopyStruct;

        #region "Constructors"


        #endregion
        #region "Methods"

        /// <summary>
        /// Copies the files specified in the Source string to the Target string.
        /// Both strings should be fully qualified filenames and can contain
        /// wildcards.  No confirmation will be asked to create folders or to
        /// overwrite existing files.
        /// 
        /// NOTE:  The Target filename(s) need to be different to the Source 
        ///        filename(s) otherwise no copy seems to take place
        /// 
        /// NOTE:  Not thread safe.  For thread safe file copying, use the methods that
        ///        specify callback event handlers specific to each thread context.
        /// 
        /// If you pass jUST a directory (done by ending the directory name with \\)
        /// you can copy an entire folder and all of its control.  I don't really understand
        /// why, but it doesn't work properly when you just pass it the folder name.
        /// e.g. MyFiles.CopyFiles ("C:\\My Documents\\*.vsd", "G:\\*.vsd", true) works
        /// BUT MyFiles.CopyDirectory ("C:\\My Documents", "G:\\My Documents", true) doesn't
        /// </summary>
        /// <param name="Source">The fully qualified filename to copy from</param>
        /// <param name="Target">The fully qualified filename to copy to</param>
        public static void CopyFiles(string Source, string Target, bool DisplayUI)
        {
            // Files are copied recursively by default, and error dialogs follow DisplayUI.
            CopyFiles(Source, Target, DisplayUI, false);
        }


        /// <summary>
        /// Copies the files specified in the Source string to the Target string.
        /// Both strings should be fully qualified filenames and can contain
        /// wildcards.  No confirmation will be asked to create folders or to
        /// overwrite existing files.
        /// 
        /// NOTE:  The Target filename(s) need to be different to the Source 
        ///        filename(s) otherwise no copy seems to take place
        /// 
        /// NOTE:  Not thread safe.  For thread safe file copying, use the methods that
        ///        specify callback event handlers specific to each thread context.
        /// 
        /// If you pass jUST a directory (done by ending the directory name with \\)
        /// you can copy an entire folder and all of its control.  I don't really understand
        /// why, but it doesn't work properly when you just pass it the folder name.
        /// e.g. MyFiles.CopyFiles ("C:\\My Documents\\*.vsd", "G:\\*.vsd", true) works
        /// BUT MyFiles.CopyDirectory ("C:\\My Documents", "G:\\My Documents", true) doesn't
        /// </summary>
        /// <param name="Source">The fully qualified filename to copy from</param>
        /// <param name="Target">The fully qualified filename to copy to</param>
        /// <param name="DisplayUI">Whether or not to show a folder progress bar</param>
        /// <param name="FilesAtRootLevelOnly">Whether to copy all files or just the
        /// files in the root source directory, if this was the last part of the path.</param>
        public static void CopyFiles(string Source, string Target, bool DisplayUI, bool FilesAtRootLevelOnly)
        {
            // Error dialogs default to the same setting as the progress UI.
            CopyFiles(Source, Target, DisplayUI, FilesAtRootLevelOnly, DisplayUI);
        }


        /// <summary>
        /// Copies the files specified in the Source string to the Target string.
        /// Both strings should be fully qualified filenames and can contain
        /// wildcards.  No confirmation will be asked to create folders or to
        /// overwrite existing files.
        /// 
        /// NOTE:  The Target filename(s) need to be different to the Source 
        ///        filename(s) otherwise no copy seems to take place
        /// 
        /// NOTE:  Not thread safe.  For thread safe file copying, use the methods that
        ///        specify callback event handlers specific to each thread context.
        /// 
        /// If you pass jUST a directory (done by ending the directory name with \\)
        /// you can copy an entire folder and all of its control.  I don't really 
        /// understand why, but it doesn't work properly when you just pass it the folder name.
        /// e.g. MyFiles.CopyFiles ("C:\\My Documents\\*.vsd", "G:\\*.vsd", true) works
        /// BUT MyFiles.CopyDirectory ("C:\\My Documents", "G:\\My Documents", true) doesn't
        /// </summary>
        /// <param name="Source">The fully qualified filename to copy from</param>
        /// <param name="Target">The fully qualified filename to copy to</param>
        /// <param name="DisplayUI">Whether or not to show a folder progress bar</param>
        /// <param name="FilesAtRootLevelOnly">Whether to copy all files or just the
        /// files in the root source directory, if this was the last part of the path.</param>
        /// <param name="DisplayErrorUI">Whether or not to show error messages</param>
        public static void CopyFiles(string Source, string Target, bool DisplayUI, bool FilesAtRootLevelOnly, bool DisplayErrorUI)
        {
            // The long-path route is taken only when the source is a single existing file. Long
            // wildcard or folder sources still fall through to the shell call below.
            if (Source.Length > MAX_PATH || Target.Length > MAX_PATH)
            {
                if (LongPathFile.Exists(Source))
                {
                    // The target folders are created first because LongPathFile.Copy does not
                    // create missing directories.
                    CreateLongPathForFile(Target);
                    // The final true overwrites an existing target, which matches the
                    // no-confirmation behaviour of the shell route.
                    LongPathFile.Copy(Source, Target, true);
                    return;
                }
            }

            // Set the SHFILEOPSTRUCT 
            m_FileCopyStruct.wFunc  = FO_COPY;
            // Assigning fFlags, rather than OR-ing into it, clears the flags left by the previous
            // call on the shared struct. Only the conditional flags below are then added.
            m_FileCopyStruct.fFlags = (ushort)(FO_Func.FOF_NOCOPYSECURITYATTRIBS | FO_Func.FOF_NOCONFIRMMKDIR | FO_Func.FOF_NOCONFIRMATION);

            if (!DisplayErrorUI)
            {
                m_FileCopyStruct.fFlags |= (ushort)FO_Func.FOF_NOERRORUI;
            }

            // FOF_SILENT does not work on Windows 2000 with .NET 2.0 installed
            if (!DisplayUI)
            {
                // Hiding progress also hides error dialogs, so a false DisplayUI overrides a true
                // DisplayErrorUI.
                m_FileCopyStruct.fFlags |= (ushort)(FO_Func.FOF_NOERRORUI | FO_Func.FOF_SILENT);
            }

            if (FilesAtRootLevelOnly)
            {
                // FOF_FILESONLY limits wildcard matches to files, and FOF_NORECURSION keeps the
                // copy to the top folder.
                m_FileCopyStruct.fFlags |= (ushort)(FO_Func.FOF_NORECURSION | FO_Func.FOF_FILESONLY);
            }
            
            // The shell reads pFrom and pTo as lists of names separated by single nulls and ended
            // by an empty name. The two extra null characters end the list, so the shell does not
            // read past the string. Removing them corrupts the path list.
            m_FileCopyStruct.pFrom = Source + "\0\0";
            // The target must end the same way. A single name here applies to every source unless
            // FOF_MULTIDESTFILES is set, and it never is.
            m_FileCopyStruct.pTo   = Target + "\0\0";

            // Call the shell function
            int nRet = SHFileOperation (ref m_FileCopyStruct);

            // Any nonzero return is treated as failure. The number is passed through in the
            // message without translation.
            if (0 != nRet)
            {
                throw new System.IO.IOException ("Error code " + nRet.ToString() + " occurred during the copy " +
                                                 "from [" + Source + "] to [" + Target + "].  Please ensure " +
                                                 "that the destination file(s) aren't in use if they exist " +
                                                 "and that the user running this application has appropriate " + 
                                                 "security."); 
            }
        }

        /// <summary>
        /// Copies the directory specified in the Source string to the Target string.
        /// Both strings should be fully qualified directory names and should not
        /// contain wildcards.
        /// </summary>
        /// <param name="Source">The fully qualified directory name to copy from</param>
        /// <param name="Target">The fully qualified directory name to copy to</param>
        /// <param name="DisplayUI">Whether or not to show a folder progress bar</param>
        /// <param name="Recursive">Whether or not to copy files recursively</param>
        /// <remarks>For some reason it won't work if the last folder name in the path ends
        /// in a terminating \</remarks>
        public static void CopyDirectory(string Source, string Target, bool DisplayUI, bool Recursive)
        {
            // Error dialogs default to the same setting as the progress UI.
            CopyDirectory(Source, Target, DisplayUI, Recursive, DisplayUI);
        }

        /// <summary>
        /// Copies the directory specified in the Source string to the Target string.
        /// Both strings should be fully qualified directory names and should not
        /// contain wildcards.
        /// </summary>
        /// <param name="Source">The fully qualified directory name to copy from</param>
        /// <param name="Target">The fully qualified directory name to copy to</param>
        /// <param name="DisplayUI">Whether or not to show a folder progress bar</param>
        /// <param name="Recursive">Whether or not to copy files recursively</param>
        /// <param name="DisplayErrorUI">Whether or not to show error messages</param>
        public static void CopyDirectory(string Source, string Target, bool DisplayUI, bool Recursive, bool DisplayErrorUI)
        {
            // Set the SHFILEOPSTRUCT 
            m_FileCopyStruct.wFunc  = FO_COPY;
            // There is no long-path route here, so every directory copy goes through the shell and
            // its path limit.
            m_FileCopyStruct.fFlags = (ushort)(FO_Func.FOF_NOCOPYSECURITYATTRIBS | FO_Func.FOF_NOCONFIRMMKDIR | FO_Func.FOF_NOCONFIRMATION);
            // Without this flag the shell copies subfolders as well.
            if (!Recursive)
            {
                m_FileCopyStruct.fFlags |= (ushort)FO_Func.FOF_NORECURSION;
            }

            // Error dialogs are suppressed only when asked. Hiding progress below suppresses them
            // as well.
            if (!DisplayErrorUI)
            {
                m_FileCopyStruct.fFlags |= (ushort)FO_Func.FOF_NOERRORUI;
            }

            if (!DisplayUI)
            {
                m_FileCopyStruct.fFlags |= (ushort)(FO_Func.FOF_NOERRORUI | FO_Func.FOF_SILENT);
            }
            
            m_FileCopyStruct.pFrom = Source + "\0\0";
            m_FileCopyStruct.pTo   = Target + "\0\0";

            // Call the shell function
            int nRet = SHFileOperation (ref m_FileCopyStruct);

            // Same check as in CopyFiles. The raw shell code is included in the message.
            if (0 != nRet)
            {
                throw new System.IO.IOException ("Error code " + nRet.ToString() + " occurred during the copy " +
                                                 "from [" + Source + "] to [" + Target + "].  Please ensure " +
                                                 "that the destination file(s) aren't in use if they exist " +
                                                 "and that the user running this application has appropriate " + 
                                                 "security."); 
            }
        }

        /// <summary>
        /// Moves the files specified in the Source string to the Target string.
        /// Both strings should be fully qualified filenames and can contain
        /// wildcards.  No confirmation will be asked to create folders or to
        /// overwrite existing files.
        /// 
        /// NOTE:  The Target filename(s) need to be different to the Source 
        ///        filename(s) otherwise no copy seems to take place
        /// 
        /// NOTE:  Not thread safe.  For thread safe file copying, use the methods that
        ///        specify callback event handlers specific to each thread context.
        /// 
        /// If you pass jUST a directory (done by ending the directory name with \\)
        /// you can copy an entire folder and all of its control.  I don't really understand
        /// why, but it doesn't work properly when you just pass it the folder name.
        /// e.g. MyFiles.CopyFiles ("C:\\My Documents\\*.vsd", "G:\\*.vsd", true) works
        /// BUT MyFiles.CopyDirectory ("C:\\My Documents", "G:\\My Documents", true) doesn't
        /// </summary>
        /// <param name="Source">The fully qualified filename to move from</param>
        /// <param name="Target">The fully qualified filename to move to</param>
        public static void MoveFiles(string Source, string Target, bool DisplayUI)
        {
            // Error dialogs default to the same setting as the progress UI.
            MoveFiles(Source, Target, DisplayUI, DisplayUI);
        }

        /// <summary>
        /// Moves the files specified in the Source string to the Target string.
        /// Both strings should be fully qualified filenames and can contain
        /// wildcards.  No confirmation will be asked to create folders or to
        /// overwrite existing files.
        /// 
        /// NOTE:  The Target filename(s) need to be different to the Source 
        ///        filename(s) otherwise no copy seems to take place
        /// 
        /// NOTE:  Not thread safe.  For thread safe file copying, use the methods that
        ///        specify callback event handlers specific to each thread context.
        /// 
        /// If you pass jUST a directory (done by ending the directory name with \\)
        /// you can copy an entire folder and all of its control.  I don't really 
        /// understand why, but it doesn't work properly when you just pass it the folder name.
        /// e.g. MyFiles.CopyFiles ("C:\\My Documents\\*.vsd", "G:\\*.vsd", true) works
        /// BUT MyFiles.CopyDirectory ("C:\\My Documents", "G:\\My Documents", true) doesn't
        /// </summary>
        /// <param name="Source">The fully qualified filename to copy from</param>
        /// <param name="Target">The fully qualified filename to copy to</param>
        /// <param name="DisplayUI">Whether or not to show a folder progress bar</param>
        /// <param name="DisplayErrorUI">Whether or not to show error messages</param>
        public static void MoveFiles(string Source, string Target, bool DisplayUI, bool DisplayErrorUI)
        {
            if (Source.Length > MAX_PATH || Target.Length > MAX_PATH)
            {
                if (LongPathFile.Exists(Source))
                {
                    // Unlike the copy branch, target folders are not created first, so a missing
                    // target folder makes the move fail.
                    LongPathFile.Move(Source, Target);
                    return;
                }
            }

            // Set the SHFILEOPSTRUCT 
            m_FileCopyStruct.wFunc  = FO_MOVE;
            m_FileCopyStruct.fFlags = (ushort)(FO_Func.FOF_NOCOPYSECURITYATTRIBS | FO_Func.FOF_NOCONFIRMMKDIR | FO_Func.FOF_NOCONFIRMATION);

            if (!DisplayErrorUI)
            {
                m_FileCopyStruct.fFlags |= (ushort)FO_Func.FOF_NOERRORUI;
            }

            if (!DisplayUI)
            {
                m_FileCopyStruct.fFlags |= (ushort)(FO_Func.FOF_NOERRORUI | FO_Func.FOF_SILENT);
            }
        
            m_FileCopyStruct.pFrom = Source + "\0\0";
            m_FileCopyStruct.pTo   = Target + "\0\0";
            
            // Call the shell function
            int nRet = SHFileOperation (ref m_FileCopyStruct);

            // Unlike the copy methods, this message omits the shell return code.
            if (0 != nRet)
            {
                throw new System.IO.IOException (
                    "An error occurred during the move from [" + Source + "] to [" + Target + "].  Please ensure " +
                    "that the destination file(s) aren't in use if they exist " +
                    "and that the user running this application has appropriate " +
                    "security.");
            }
        }

        /// <summary>
        /// Renames the the SourceFile to the TargetFile.
        /// Both strings should be fully qualified filenames and can contain
        /// wildcards.
        /// 
        /// NOTE:  The Target filename needs to be different to the Source filename.
        ///        
        /// NOTE:  Not thread safe.  For thread safe file copying, use the methods that
        ///        specify callback event handlers specific to each thread context.
        /// 
        /// </summary>
        /// <param name="SourceFile">The fully qualified filename of the file to move from</param>
        /// <param name="TargetFile">The fully qualified filename of the file to move to</param>
        /// <param name="DisplayUI">Makes full use of the Windows system UI</param>
        public static void RenameSingleFile(string SourceFile, string TargetFile, bool DisplayUI)
        {
            if (SourceFile.Length > MAX_PATH || TargetFile.Length > MAX_PATH)
            {
                if (LongPathFile.Exists(SourceFile))
                {
                    // Same long-path rule as MoveFiles. Target folders are not created.
                    LongPathFile.Move(SourceFile, TargetFile);
                    return;
                }
            }

            // Set the SHFILEOPSTRUCT 
            m_FileCopyStruct.wFunc  = FO_MOVE;
            m_FileCopyStruct.fFlags = (ushort)(FO_Func.FOF_NOCOPYSECURITYATTRIBS | FO_Func.FOF_NOCONFIRMMKDIR | FO_Func.FOF_NOCONFIRMATION);

            // There is no separate error-UI switch here, so error dialogs show exactly when
            // progress does.
            if (!DisplayUI)
            {
                m_FileCopyStruct.fFlags |= (ushort)(FO_Func.FOF_NOERRORUI | FO_Func.FOF_SILENT);
            }
            
            m_FileCopyStruct.pFrom = SourceFile + "\0\0";
            m_FileCopyStruct.pTo   = TargetFile + "\0\0";

            // Call the shell function
            int nRet = SHFileOperation (ref m_FileCopyStruct);
            
            if (0 != nRet)
            {
                // This message names neither path nor return code.
                throw new System.IO.IOException (
                    "An error occurred during the rename.  Please ensure " +
                    "that the destination file(s) aren't in use if they exist " +
                    "and that the user running this application has appropriate " +
                    "security.");
            }
        }
        

        /// <summary>
        /// Deletes the files specified by the source string, optionally to the recycle bin.
        /// The string can be a fully qualified filename and can contain
        /// wildcards.  No confirmation will be asked.
        /// </summary>
        /// <param name="Source">The fully qualified filename to copy from</param>
        /// <param name="DisplayUI">Whether or not to show a folder progress bar</param>
        /// <param name="SendToRecycleBin">Whether to delete the file or move to the recycle bin</param>
        /// <remarks>Do not use with protected system files or directories</remarks>
        public static void DeleteFiles(string Source, bool DisplayUI, bool SendToRecycleBin)
        {
            // Error dialogs default to the same setting as the progress UI.
            DeleteFiles(Source, DisplayUI, SendToRecycleBin, DisplayUI);
        }

        /// <summary>
        /// Deletes the files specified by the source string, optionally to the recycle bin.
        /// The string can be a fully qualified filename and can contain
        /// wildcards.  No confirmation will be asked.
        /// </summary>
        /// <param name="Source">The fully qualified filename to copy from</param>
        /// <param name="DisplayUI">Whether or not to show a folder progress bar</param>
        /// <param name="SendToRecycleBin">Whether to delete the file or move to the recycle bin</param>
        /// <param name="DisplayErrorUI">Whether or not to show error messages</param>
        /// <remarks>Do not use with protected system files or directories</remarks>
        public static void DeleteFiles(string Source, bool DisplayUI, bool SendToRecycleBin, bool DisplayErrorUI)
        {
            // Only the source length matters here because a delete has no target.
            if (Source.Length > MAX_PATH && !SendToRecycleBin)
            {
                // A long path that is not an existing file, such as a folder or a wildcard, still
                // goes to the shell.
                if (LongPathFile.Exists(Source))
                {
                    // This removes the file permanently, so it is used only when the recycle bin
                    // is not asked for.
                    LongPathFile.Delete(Source);
                    return;
                }
            }

            m_FileCopyStruct.wFunc  = FO_DELETE;
            // Delete starts from no-confirmation only. The copy-specific flags do not apply.
            m_FileCopyStruct.fFlags = (ushort)FO_Func.FOF_NOCONFIRMATION;

            if (SendToRecycleBin)
            {
                // FOF_ALLOWUNDO sends deleted items to the recycle bin instead of removing them.
                m_FileCopyStruct.fFlags |= (ushort)FO_Func.FOF_ALLOWUNDO;
            }

            if (!DisplayErrorUI)
            {
                m_FileCopyStruct.fFlags |= (ushort)FO_Func.FOF_NOERRORUI;
            }

            if (!DisplayUI)
            {
                m_FileCopyStruct.fFlags |= (ushort)(FO_Func.FOF_NOERRORUI | FO_Func.FOF_SILENT);
            }
            
            m_FileCopyStruct.pFrom = Source + "\0\0";
            
            // Call the Windows API function
            int nRet = SHFileOperation (ref m_FileCopyStruct);

            if (0 != nRet)
            {
                throw new System.IO.IOException("An error occurred during the delete of [" + Source + "].  Please ensure " +
                                                 "that the user running this application has appropriate " +
                                                 "security and that the file is not in use.");
            }
        }

        /// <summary>
        /// Creates the directory for a long forward slash path if it does not already exist.
        /// The filePath should include the file name at the end of the path.
        /// </summary>
        /// <param name="filePath">The complete path including file name to create.</param>
        public static void CreateLongPathForFile(string filePath)
        {
            string createdPath = string.Empty;
            // For paths starting with "\\\\", creation waits until an existing root level is found.
            bool rootReached = !filePath.StartsWith("\\\\");
            // LastIndexOf returns -1 when the path has no backslash, and Substring then throws
            // ArgumentOutOfRangeException. The file name after the last backslash is dropped. For
            // example, "C:\\a\\b\\f.txt" gives "C:\\a\\b".
            string directoryPath = filePath.Substring(0, filePath.LastIndexOf("\\"));
            // "C:\\a\\b" splits into "C:", "a", "b", so each folder level is built and checked in
            // turn from the root down.
            string[] folders = directoryPath.Split('\\');

            foreach (string folder in folders)
            {
                // Empty segments, such as the leading ones of "\\\\server", keep their backslash.
                if (folder.Length == 0)
                {
                    createdPath += "\\";
                    continue;
                }

                // Path.Combine starting from an empty string returns just the first part, so the
                // first pass yields "C:".
                createdPath = Path.Combine(createdPath, folder);

                // If the folder is a drive not a string, then it needs the \ added back.
                if (createdPath.EndsWith(":"))
                {
                    // Without the backslash, the next combine would give "C:a", which is relative
                    // to the drive's current folder. With it, the steps are "C:\\", "C:\\a" and
                    // "C:\\a\\b".
                    createdPath += "\\";
                }

                // Create is attempted whenever Exists reports false, including when Exists returns
                // false because the path is too long for it to check.
                if (!Directory.Exists(createdPath))
                {
                    // The long-path library is used for creation so that levels beyond the normal
                    // limit can still be made.
                    if (rootReached)
                    {
                        Microsoft.Experimental.IO.LongPathDirectory.Create(createdPath);
                    }
                }
                else
                {
                    rootReached = true;
                }
            }
        }
        
        #endregion 
    }
    #endregion
}
