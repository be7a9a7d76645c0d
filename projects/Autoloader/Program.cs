using System;
using System.IO;
using System.Windows.Forms;
using System.Xml;

namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// Start of Autoloader.exe: the Autoloader of its folder, run with its command line; run by BaseCamp's
    /// service from its temporary copy, that of the client folder the service.xml beside it names.
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            string root = Path.GetDirectoryName(Application.ExecutablePath);
            if (File.Exists(Path.Combine(root, "service.xml")))
            {
                XmlDocument service = new XmlDocument();
                service.Load(Path.Combine(root, "service.xml"));
                root = service.SelectSingleNode("/ServiceSettings/Path").InnerText;
            }
            return new Autoloader(root, args).Run();
        }
    }
}
