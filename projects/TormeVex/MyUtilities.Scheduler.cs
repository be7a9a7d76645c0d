using System.Drawing.Printing;

namespace TormeVex
{
    public static partial class MyUtilities
    {
        /// <summary>The name of the default printer; empty when there is none.</summary>
        public static string GetDefaultPrinter()
        {
            PrinterSettings settings = new PrinterSettings();
            return settings.IsDefaultPrinter ? settings.PrinterName : string.Empty;
        }

        /// <summary>The printers a server may print to: those installed on this machine.</summary>
        public static System.Collections.Generic.List<string> GetAvailableBackEndPrinters()
        {
            System.Collections.Generic.List<string> printers = new System.Collections.Generic.List<string>();
            foreach (string printer in PrinterSettings.InstalledPrinters)
                printers.Add(printer);
            return printers;
        }

        /// <summary>Whether a printer of that name is installed.</summary>
        public static bool GetValidPrinter(string PrinterName)
        {
            return GetAvailableBackEndPrinters().Contains(PrinterName);
        }
    }
}
