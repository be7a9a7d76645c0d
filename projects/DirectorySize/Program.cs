/*
 * Totals the sizes of the current directory's immediate subdirectories, grouped by the year and
 * month of each one's last write time, for years 2013 to 2015 only. Main fills the dictionary,
 * calling DirSize, then prints each group in key order with its size in millions of bytes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace DirectorySize
{
    class Program
    {
        static void Main(string[] args)
        {
            var info = new DirectoryInfo(Environment.CurrentDirectory);

            var directories = info.GetDirectories();

            var dic = new Dictionary<string, long>();

            foreach (var dir in directories)
            {
                // Keys look like "2014 03"; padding the month keeps string order chronological.
                var key = dir.LastWriteTime.Year + " " + (dir.LastWriteTime.Month < 10 ? "0" + dir.LastWriteTime.Month : dir.LastWriteTime.Month.ToString());

                if (key.StartsWith("2013") || key.StartsWith("2014") || key.StartsWith("2015"))
                {
                    var size = DirSize(dir);


                    if (dic.ContainsKey(key))
                    {
                        dic[key] += size;
                    }
                    else
                    {
                        dic.Add(key, size);
                    }
                }
            }

            var sortedDic = dic.ToList().OrderBy(x => x.Key);

            foreach (var key in sortedDic)
            {
                // A group totalling 2,500,000 bytes prints as 2.5.
                Console.WriteLine(key.Key + "\t" + key.Value / (1000.0 * 1000));
            }

            Console.WriteLine("Done");
            // Holds the console open until Enter is pressed.
            Console.ReadLine();
        }

        public static long DirSize(DirectoryInfo d)
        {
            long Size = 0;

            // Add file sizes.
            FileInfo[] fis = d.GetFiles();
            foreach (FileInfo fi in fis)
            {
                Size += fi.Length;
            }
            // Add subdirectory sizes.
            DirectoryInfo[] dis = d.GetDirectories();
            foreach (DirectoryInfo di in dis)
            {
                // Recursion adds files at every depth of nesting.
                Size += DirSize(di);
            }
            return (Size);
        }
    }
}
