using System;
using System.IO;
using System.Windows.Forms;

namespace ZALDETIA.Autoloader
{
    /// <summary>Start of Autoloader.exe: the Autoloader of its folder, run with its command line.</summary>
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            return new Autoloader(Path.GetDirectoryName(Application.ExecutablePath), args).Run();
        }
    }
}
