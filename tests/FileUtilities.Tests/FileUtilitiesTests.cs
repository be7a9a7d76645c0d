/*
 * Tests the FileUtilities helpers against real files in a temporary folder that each test makes
 * and Dispose removes. Dispose clears read-only flags first so the removal can succeed. The tests
 * cover recursive file listing, copying a tree over read-only files, emptying and removing a
 * folder, and clearing read-only flags. They also cover reading a program path from the registry,
 * judging binary files by extension, driving a console FTP client and parsing its listing, and
 * copying, moving and deleting files on long paths.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Xunit;
using Utils = FileUtilities.FileUtilities;

namespace FileUtilities.Tests
{
    public class FileUtilitiesTests : IDisposable
    {
        private readonly string _root = Path.Combine(Path.GetTempPath(), "fileutil_" + Guid.NewGuid().ToString("N"));

        public FileUtilitiesTests() => Directory.CreateDirectory(_root);

        public void Dispose()
        {
            // A file left read-only by a test would make the recursive delete fail, so every
            // file's attributes are reset first.
            foreach (var f in Directory.GetFiles(_root, "*", SearchOption.AllDirectories))
                File.SetAttributes(f, FileAttributes.Normal);
            Directory.Delete(_root, true);
        }

        /// <summary>
        /// Creates any missing parent folders, so a test can write a nested path in one call.
        /// Returns the full path.
        /// </summary>
        private string Write(string relative, string text)
        {
            var path = Path.Combine(_root, relative);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, text);
            return path;
        }

        [Fact]
        public void CreateFileList_FindsMatchingFilesInEveryFolder()
        {
            Write("a.txt", "1");
            Write("b.log", "2");
            Write(Path.Combine("sub", "c.txt"), "3");
            Write(Path.Combine("sub", "deeper", "d.txt"), "4");
            var dirs = new List<string>();
            var files = new List<string>();
            // Only names matching *.txt are gathered, from the root and every sub-folder, so b.log
            // is left out. dirs stays empty.
            Utils.CreateFileList(_root, new[] { "*.txt" }, ref dirs, ref files);
            Assert.Equal(new[] { "a.txt", "c.txt", "d.txt" }, files.Select(Path.GetFileName).OrderBy(n => n));
            Assert.Empty(dirs);
        }

        [Fact]
        public void CopyDirectory_CopiesTheTree_OverwritingReadOnlyFiles()
        {
            Write(Path.Combine("src", "a.txt"), "new");
            Write(Path.Combine("src", "sub", "b.txt"), "b");
            var old = Write(Path.Combine("dst", "a.txt"), "old");
            File.SetAttributes(old, FileAttributes.ReadOnly);
            // The destination's a.txt is read-only, and the copy still replaces its text with the
            // source's.
            Utils.CopyDirectory(Path.Combine(_root, "src"), Path.Combine(_root, "dst"));
            Assert.Equal("new", File.ReadAllText(old));
            Assert.Equal("b", File.ReadAllText(Path.Combine(_root, "dst", "sub", "b.txt")));
        }

        [Fact]
        public void DeleteFilesInDirectory_EmptiesTheFolder_AndRemovesItOnlyWhenAsked()
        {
            var dir = Path.Combine(_root, "d");
            File.SetAttributes(Write(Path.Combine("d", "a.txt"), "a"), FileAttributes.ReadOnly);
            Write(Path.Combine("d", "sub", "b.txt"), "b");
            // With false, every file and sub-folder goes, read-only ones included, but the folder
            // itself stays. With true, the folder is removed as well.
            Utils.DeleteFilesInDirectory(dir, false);
            Assert.True(Directory.Exists(dir));
            Assert.Empty(Directory.GetFileSystemEntries(dir));
            Utils.DeleteFilesInDirectory(dir, true);
            Assert.False(Directory.Exists(dir));
        }

        [Fact]
        public void UnsetReadOnlyOnDirectory_ClearsTheFlagInSubfolders()
        {
            var file = Write(Path.Combine("r", "sub", "a.txt"), "a");
            File.SetAttributes(file, FileAttributes.ReadOnly);
            Utils.UnsetReadOnlyOnDirectory(Path.Combine(_root, "r"));
            Assert.False(File.GetAttributes(file).HasFlag(FileAttributes.ReadOnly));
        }

        [Fact]
        public void FindWinZip32Path_TakesTheQuotedPathOfTheRegisteredOpenCommand()
        {
            // Mono keeps the machine's registry under MONO_REGISTRY_PATH; this one starts empty.
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(_root, "registry"));
            // The key's default value holds a quoted program path followed by a quoted argument.
            // Only the text inside the first pair of quotes is expected back.
            using (var key = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(@"Applications\WINZIP32.EXE\Shell\Open\Command"))
                key.SetValue("", "\"C:\\Program Files\\WinZip\\winzip32.exe\" \"%1\"");
            Assert.Equal(@"C:\Program Files\WinZip\winzip32.exe", Utils.FindWinZip32Path());
        }

        [Theory]
        [InlineData("Notes.TXT", false)]
        [InlineData("setup.exe", true)]
        public void IsFileBinary_GoesByTheExtension(string name, bool binary)
        {
            Assert.Equal(binary, Utils.IsFileBinary(name));
        }

        [Fact]
        public void WindowsFTP_ParsesTheListingOfTheConsoleFtpClient()
        {
            // A stand-in "ftp" on the PATH prints a server listing and copies the script it was given.
            var bin = Path.Combine(_root, "bin");
            Directory.CreateDirectory(bin);
            var ftp = Path.Combine(bin, "ftp");
            // The script copies the file passed as -s: to FTP_TEST_DIR/script and prints
            // FTP_TEST_DIR/listing. The test thus controls the listing and can read back the
            // commands WindowsFTP sent.
            File.WriteAllText(ftp, "#!/bin/sh\nfor a in \"$@\"; do case \"$a\" in -s:*) cp \"${a#-s:}\" \"$FTP_TEST_DIR/script\";; esac; done\ncat \"$FTP_TEST_DIR/listing\"\n");
            // The script must be executable to be run when found on PATH.
            System.Diagnostics.Process.Start("chmod", "+x " + ftp).WaitForExit();
            Write("listing", "150 Opening data channel for directory listing\n" +
                "-rw-r--r-- 1 ftp ftp       2048 Mar 05 14:22 report.txt\n" +
                "drwxr-xr-x 1 ftp ftp          0 Mar 05  2019 archive\n" +
                "226 Transfer OK\n");
            var oldPath = Environment.GetEnvironmentVariable("PATH");
            // Putting the script's folder first on PATH makes it the ftp that WindowsFTP starts.
            Environment.SetEnvironmentVariable("PATH", bin + Path.PathSeparator + oldPath);
            Environment.SetEnvironmentVariable("FTP_TEST_DIR", _root);
            try
            {
                var client = new WindowsFTP("ftp.test", "user", "secret") { UseDebugMode = false };
                // The 150 and 226 status lines are not taken as entries. The line starting with a
                // dash is a file and the one starting with d is a folder, so *.txt keeps
                // report.txt.
                Assert.Equal(new[] { "report.txt" }, client.GetFileList("/out", "*.txt"));
                Assert.Equal(new[] { "archive" }, client.GetFolderList("/out", null));
                var file = Assert.Single(client.GetFileListWithSizes("/out", null));
                Assert.Equal(2048, file.FileSize);
                // The file's entry shows a time and no year, so the current year is filled in.
                Assert.Equal(new DateTime(DateTime.Today.Year, 3, 5, 14, 22, 0), file.FileModifiedDate);
                var script = File.ReadAllText(Path.Combine(_root, "script"));
                Assert.Contains("cd \"/out\"", script);
                Assert.Contains("dir" + Environment.NewLine, script);

                Write("listing", "550 Directory not found\n");
                // A listing that is only a 550 reply makes the call throw ApplicationException.
                Assert.Throws<ApplicationException>(() => client.GetFileList("/missing", null));
            }
            finally
            {
                Environment.SetEnvironmentVariable("PATH", oldPath);
            }
        }

        [Fact]
        public void LongPaths_AreCopiedMovedAndDeleted_CreatingTheTargetFolders()
        {
            // Past MAX_PATH the Windows shell is bypassed for the long-path calls; paths are built
            // with backslashes, as the callers do.
            var folder = new string('f', 100);
            var source = Write(Path.Combine(folder, folder, "source.txt"), "data");
            var target = _root + "\\" + folder + "\\" + folder + "\\" + folder + "\\copy.txt";
            // The third folder does not exist yet, and CopyFiles creates it before writing the
            // copy.
            FileCopy.CopyFiles(source, target, false);
            var copied = Path.Combine(_root, folder, folder, folder, "copy.txt");
            Assert.Equal("data", File.ReadAllText(copied));

            var moved = Path.Combine(_root, folder, folder, folder, "moved.txt");
            FileCopy.MoveFiles(copied, moved, false);
            Assert.False(File.Exists(copied));
            Assert.Equal("data", File.ReadAllText(moved));

            FileCopy.DeleteFiles(moved, false, false);
            Assert.False(File.Exists(moved));
        }
    }
}
