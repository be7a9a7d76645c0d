using System.Collections.Generic;
using System;
using System.IO;
using System.Text;
using Ionic.Zip;

namespace TormeVex
{
    /// <summary>Stored data compressed as a zip archive holding one entry.</summary>
    public static class Zip
    {
        /// <summary>The bytes as a zip archive of one entry.</summary>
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

        /// <summary>
        /// The stream's data (from its start when startAtBeginning) GZip-compressed, in a new
        /// stream at position 0; closeInput closes the given stream once it is read.
        /// </summary>
        public static Stream CompressStream(Stream input, bool startAtBeginning, bool closeInput)
        {
            MemoryStream output = new MemoryStream();
            using (System.IO.Compression.GZipStream gzip = new System.IO.Compression.GZipStream(output, System.IO.Compression.CompressionMode.Compress, true))
            {
                CopyFrom(input, startAtBeginning, gzip);
            }
            if (closeInput)
                input.Close();
            output.Position = 0;
            return output;
        }

        /// <summary>The GZip data of the stream (from its start when startAtBeginning) decompressed, in a new stream at position 0.</summary>
        public static Stream DeCompressStream(Stream input, bool startAtBeginning, bool closeInput)
        {
            if (startAtBeginning && input.CanSeek)
                input.Position = 0;
            MemoryStream output = new MemoryStream();
            using (System.IO.Compression.GZipStream gzip = new System.IO.Compression.GZipStream(input, System.IO.Compression.CompressionMode.Decompress, true))
            {
                gzip.CopyTo(output);
            }
            if (closeInput)
                input.Close();
            output.Position = 0;
            return output;
        }

        private static void CopyFrom(Stream input, bool startAtBeginning, Stream destination)
        {
            if (startAtBeginning && input.CanSeek)
                input.Position = 0;
            input.CopyTo(destination);
        }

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
