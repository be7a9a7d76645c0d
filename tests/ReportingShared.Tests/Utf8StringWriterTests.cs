/*
 * Checks that XML written through Utf8StringWriter declares utf-8; an XmlWriter takes its declared
 * encoding from the TextWriter it wraps, and a plain StringWriter reports UTF-16.
 */
using System.Xml;
using Xunit;

namespace ReportingShared.Tests
{
    public class Utf8StringWriterTests
    {
        [Fact]
        public void XmlWrittenToItDeclaresUtf8()
        {
            var writer = new Utf8StringWriter();
            // Disposing the XmlWriter flushes it before the text is read.
            using (var xml = XmlWriter.Create(writer))
            {
                xml.WriteElementString("Report", "x");
            }
            Assert.StartsWith("<?xml version=\"1.0\" encoding=\"utf-8\"?>", writer.ToString());
        }
    }
}
