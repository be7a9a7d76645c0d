/*
 * Builds four dated folders in a temporary root, each holding one file in a subfolder, then runs
 * the DirectorySize program's private static Main by reflection. During the run the working
 * directory is the root and the console is redirected. The expected output gives one line per year
 * and month, with sizes in units of 1,000,000 bytes, covering only folders dated 2013 to 2015. The
 * working directory and console are restored, and the root is deleted, whatever Main does.
 */
using System;
using System.IO;
using System.Reflection;
using Xunit;

namespace DirectorySize.Tests
{
    public class ProgramTests
    {
        [Fact]
        public void Main_PrintsSizesOfFolders_ByMonth_For2013To2015Only()
        {
            var root = Path.Combine(Path.GetTempPath(), "dirsize_" + Guid.NewGuid().ToString("N"));
            string Folder(string name, int bytes, DateTime written)
            {
                var d = Path.Combine(root, name);
                Directory.CreateDirectory(Path.Combine(d, "sub"));
                File.WriteAllBytes(Path.Combine(d, "sub", "f.bin"), new byte[bytes]);
                // Set after the contents are created, because adding the subfolder would otherwise
                // move the folder's write time to now.
                Directory.SetLastWriteTime(d, written);
                return d;
            }
            Folder("a", 1500000, new DateTime(2014, 3, 5));
            Folder("b", 1000000, new DateTime(2014, 3, 20));
            Folder("c", 500000, new DateTime(2013, 11, 1));
            Folder("d", 700000, new DateTime(2016, 1, 1));
            var oldDir = Environment.CurrentDirectory;
            var oldOut = Console.Out;
            var oldIn = Console.In;
            var output = new StringWriter();
            try
            {
                Environment.CurrentDirectory = root;
                Console.SetOut(output);
                // Supplies one empty line, so any read of standard input returns instead of
                // waiting.
                Console.SetIn(new StringReader("\n"));
                var main = Assembly.Load("DirectorySize").GetType("DirectorySize.Program").GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
                main.Invoke(null, new object[] { new string[0] });
            }
            finally
            {
                Environment.CurrentDirectory = oldDir;
                Console.SetOut(oldOut);
                Console.SetIn(oldIn);
                Directory.Delete(root, true);
            }
            // Removing carriage returns lets the comparison work with either line ending.
            var lines = output.ToString().Replace("\r", "").TrimEnd('\n').Split('\n');
            // a and b share March 2014: 1,500,000 + 1,000,000 = 2,500,000 bytes gives 2.5, and d,
            // dated 2016, is left out.
            Assert.Equal(new[] { "2013 11\t0.5", "2014 03\t2.5", "Done" }, lines);
        }
    }
}
