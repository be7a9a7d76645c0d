/*
 * Offers two static XML helpers: Format parses a string into an XmlDocument and writes it back
 * through an indented XmlWriter into a memory buffer, then turns those bytes into text, and
 * ReplaceSpecialCharacters escapes markup characters. Format's finally block calls the private
 * dispose helpers, so the writer and stream are closed on both success and failure.
 */
namespace WeltaRiaEditor.EditorClassLibrary
{
    internal static class XMLHelper
    {
        public static bool Format(string StringIn, out string FormattedString)
        {
            System.Xml.XmlWriterSettings Settings = null;
            System.IO.MemoryStream Stream = null;
            System.Xml.XmlWriter Writer = null;
            bool bRetStatus = true;

            // FormattedString stays empty unless every step succeeds; on any exception the user
            // sees a message box and false is returned.
            FormattedString = string.Empty;
            try
            {
                Settings = new System.Xml.XmlWriterSettings();
                Settings.Encoding = new System.Text.UTF8Encoding(false);  // Don't want the extra 3 BOM bytes at front
                Settings.OmitXmlDeclaration = true;
                Settings.Indent = true;
                Settings.ConformanceLevel = System.Xml.ConformanceLevel.Document;
                System.Xml.XmlDocument XmlDoc = new System.Xml.XmlDocument();
                XmlDoc.LoadXml(StringIn);
                Stream = new System.IO.MemoryStream();
                Writer = System.Xml.XmlWriter.Create(Stream, Settings);
                XmlDoc.Save(Writer);
                // Decoding uses the same BOM-less UTF-8 encoding the writer was given, so the text
                // matches the written bytes.
                FormattedString = Settings.Encoding.GetString(Stream.ToArray(), 0, (int)Stream.Length);
            }
            catch (System.Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("There was an error validating the xml:\n" + ex.Message, "Validation error");
                bRetStatus = false;
            }
            finally
            {
                DisposeXmlWriter(Writer);
                DisposeMemoryStream(Stream);
            }

            return bRetStatus;
        }

        public static string ReplaceSpecialCharacters(string sXML)
        {
            // Escape replaces <, >, &, quote and apostrophe with their XML entities.
            return System.Security.SecurityElement.Escape(sXML);
        }

        private static void DisposeXmlWriter(System.Xml.XmlWriter Writer)
        {
            // The null check lets Format's finally run even when an exception came before the
            // writer was created.
            if (Writer != null)
            {
                Writer.Flush();
                Writer.Close();
                Writer = null;
            }
        }

        private static void DisposeMemoryStream(System.IO.MemoryStream Stream)
        {
            // The null check covers an exception thrown before the stream was created.
            if (Stream != null)
            {
                Stream.Close();
                Stream.Dispose();
                Stream = null;
            }
        }

    }
}
