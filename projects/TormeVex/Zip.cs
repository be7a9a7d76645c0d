using System.IO;
using System.Text;
using Ionic.Zip;

namespace TormeVex
{
    /// <summary>Stored data compressed as a zip archive holding one entry.</summary>
    public static class Zip
    {
        private const string EntryName = "data";

        public static byte[] ZipData(string data, string password = null)
        {
            using (ZipFile zip = new ZipFile())
            using (MemoryStream output = new MemoryStream())
            {
                zip.Password = password;
                zip.AddEntry(EntryName, Encoding.UTF8.GetBytes(data));
                zip.Save(output);
                return output.ToArray();
            }
        }

        /// <summary>The bytes of the single entry, for binary data.</summary>
        /// <summary>Zips bytes (an image) as the one entry.</summary>
        public static byte[] ZipData(byte[] data)
        {
            using (ZipFile zip = new ZipFile())
            using (MemoryStream output = new MemoryStream())
            {
                zip.AddEntry(EntryName, data);
                zip.Save(output);
                return output.ToArray();
            }
        }

        public static byte[] UnZipDataByte(byte[] data)
        {
            using (ZipFile zip = ZipFile.Read(new MemoryStream(data)))
            using (MemoryStream output = new MemoryStream())
            {
                zip[EntryName].Extract(output);
                return output.ToArray();
            }
        }

        public static string UnZipData(byte[] data)
        {
            return UnZipData(data, null);
        }

        public static string UnZipData(byte[] data, string password)
        {
            using (ZipFile zip = ZipFile.Read(new MemoryStream(data)))
            using (MemoryStream output = new MemoryStream())
            {
                zip[EntryName].ExtractWithPassword(output, password);
                return Encoding.UTF8.GetString(output.ToArray());
            }
        }
    }
}
