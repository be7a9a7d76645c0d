/*
 * Tests the CRC class in two ways. Its string checksum is checked against the standard CRC-32
 * check value. Its file checksum is worked out chunk by chunk, with each chunk seeded by the
 * previous chunk's result.
 */
using System;
using System.IO;
using Xunit;
using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.AutoloaderLib.Tests
{
    public class CRCTests
    {
        [Fact]
        public void CRCString_GivesTheStandardCrc32CheckValue()
        {
            Assert.Equal("3421780262", new CRC().CRCString("123456789"));
        }

        [Fact]
        public void CRCChunkedFile_SeedsEachChunkWithThePreviousResult()
        {
            string file = Path.GetTempFileName();
            try
            {
                // CHUNK_SIZE plus 7840 characters makes two chunks, the second shorter. The
                // letters a to z keep the text ASCII, so characters and bytes in the file match.
                char[] text = new char[CRC.CHUNK_SIZE + 7840];
                for (int i = 0; i < text.Length; i++)
                    text[i] = (char)('a' + i % 26);
                string content = new string(text);
                File.WriteAllText(file, content);

                CRC crc = new CRC();
                string first = crc.CRCString(content.Substring(0, CRC.CHUNK_SIZE));
                string expected = crc.CRCString(content.Substring(CRC.CHUNK_SIZE), long.Parse(first));
                Assert.Equal(expected, crc.CRCChunkedFile(file));
                // The chained result must differ from a single pass over the whole text.
                Assert.NotEqual(crc.CRCString(content), expected);
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
