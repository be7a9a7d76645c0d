using System.Text;

namespace WeltaRia.WebCommon.Encryption
{
    /// <summary>
    /// Bytes to encrypt or that were decrypted; text is turned into bytes in the encoding given.
    /// </summary>
    public class Data
    {
        /// <summary>
        /// Windows-1252, the encoding of services older than version 12.
        /// </summary>
        public static Encoding CODE_PAGE_1252
        {
            get { return Encoding.GetEncoding(1252); }
        }

        public byte[] Bytes { get; set; }

        /// <summary>No bytes yet (Bytes is set later).</summary>
        public Data()
        {
            Bytes = new byte[0];
        }

        /// <summary>
        /// The text in Windows-1252 when that code page holds every character of it, else in
        /// UTF-8 (so passwords of older services keep their bytes).
        /// </summary>
        public static Data EncodeAsCodePage1252OrUTF8BasedOnData(string text)
        {
            Encoding strict = Encoding.GetEncoding(1252, EncoderFallback.ExceptionFallback, DecoderFallback.ExceptionFallback);
            try
            {
                return new Data(strict.GetBytes(text));
            }
            catch (EncoderFallbackException)
            {
                return new Data(text, Encoding.UTF8);
            }
        }

        public Data(byte[] bytes)
        {
            Bytes = bytes;
        }

        public Data(string text, Encoding encoding)
        {
            Bytes = encoding.GetBytes(text);
        }

        /// <summary>The bytes as hexadecimal digits, two a byte (e.g. 0A FF gives "0AFF").</summary>
        public string ToHex()
        {
            StringBuilder hex = new StringBuilder(Bytes.Length * 2);
            foreach (byte b in Bytes)
            {
                hex.Append(b.ToString("X2"));
            }
            return hex.ToString();
        }
    }
}
