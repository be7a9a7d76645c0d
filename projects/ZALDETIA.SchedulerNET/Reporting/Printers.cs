/*
 * Turns a base-64 string back into PrinterSettings or PageSettings by decoding it and running
 * BinaryFormatter over the bytes; both public methods share Deserialize and differ only in their
 * cast.
 */
using System;
using System.Drawing.Printing;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace TormeVex
{
    /// <summary>A report's stored printer and page settings (the serialized settings, in base 64) read back.</summary>
    public static class Printers
    {
        public static PrinterSettings DeserializeReportPrinterSettings(string Settings)
        {
            return (PrinterSettings)Deserialize(Settings);
        }

        public static PageSettings DeserializeReportPageSettings(string Settings)
        {
            return (PageSettings)Deserialize(Settings);
        }

        private static object Deserialize(string Settings)
        {
            // A malformed base-64 string throws FormatException, and a stream holding another type
            // makes the caller's cast throw InvalidCastException.
            using (MemoryStream stream = new MemoryStream(Convert.FromBase64String(Settings)))
                return new BinaryFormatter().Deserialize(stream);
        }
    }
}
