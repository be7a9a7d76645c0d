// Stand-in for the report engine's exports (no package serves it; a plain stand-in of a renderer): the
// run document's text lines written as PDF (standard Courier font, its Latin-1 text in the Windows ANSI encoding), RTF, plain text or TIFF images.
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text;
using DataDynamics.ActiveReports.Document;

namespace DataDynamics.ActiveReports.Export.Pdf
{
    /// <summary>
    /// The run document's pages leave here only as their plain text lines: PDF as 10-point Courier
    /// text, RTF in Courier New, text split by form feeds, and TIFF as monospace lines drawn at 100
    /// dpi. The library's own exports render each page as laid out, with its controls, fonts,
    /// images and positions. Characters outside Latin-1 become '?' in this PDF, where the library
    /// embeds fonts.
    /// </summary>
    public class PdfExport
    {
        public void Export(Document.Document document, string filePath)
        {
            List<string> objects = new List<string> { "<< /Type /Catalog /Pages 2 0 R >>", null, "<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>" };
            List<string> kids = new List<string>();
            foreach (Page page in document.Pages)
            {
                StringBuilder content = new StringBuilder("BT /F1 10 Tf 12 TL 40 752 Td\n");
                foreach (string line in page.Lines)
                    content.Append("(" + line.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)") + ") Tj T*\n");
                content.Append("ET");
                objects.Add("<< /Length " + Encoding.GetEncoding(28591).GetByteCount(content.ToString()) + " >>\nstream\n" + content + "\nendstream");
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (objects.Count) + " 0 R >>");
                kids.Add(objects.Count + " 0 R");
            }
            objects[1] = "<< /Type /Pages /Kids [" + string.Join(" ", kids) + "] /Count " + kids.Count + " >>";
            using (FileStream stream = File.Create(filePath))
            {
                Encoding latin1 = Encoding.GetEncoding(28591);
                List<long> offsets = new List<long>();
                byte[] bytes = latin1.GetBytes("%PDF-1.4\n");
                stream.Write(bytes, 0, bytes.Length);
                for (int i = 0; i < objects.Count; i++)
                {
                    offsets.Add(stream.Position);
                    bytes = latin1.GetBytes((i + 1) + " 0 obj\n" + objects[i] + "\nendobj\n");
                    stream.Write(bytes, 0, bytes.Length);
                }
                StringBuilder xref = new StringBuilder("xref\n0 " + (objects.Count + 1) + "\n0000000000 65535 f \n");
                foreach (long offset in offsets)
                    xref.Append(offset.ToString("D10") + " 00000 n \n");
                xref.Append("trailer\n<< /Size " + (objects.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + stream.Position + "\n%%EOF\n");
                bytes = latin1.GetBytes(xref.ToString());
                stream.Write(bytes, 0, bytes.Length);
            }
        }
    }
}

namespace DataDynamics.ActiveReports.Export.Rtf
{
    public class RtfExport
    {
        public void Export(Document.Document document, string filePath)
        {
            StringBuilder rtf = new StringBuilder(@"{\rtf1\ansi{\fonttbl{\f0 Courier New;}}\f0\fs20 ");
            rtf.Append(string.Join(@"\page ", document.Pages.Select(p => string.Concat(p.Lines.Select(l =>
                string.Concat(l.Select(c => c == '\\' || c == '{' || c == '}' ? "\\" + c : c > 127 ? @"\u" + (int)c + "?" : c.ToString())) + @"\par ")))));
            rtf.Append("}");
            File.WriteAllText(filePath, rtf.ToString());
        }
    }
}

namespace DataDynamics.ActiveReports.Export.Text
{
    public class TextExport
    {
        /// <summary>The lines, pages parted by a form feed.</summary>
        public void Export(Document.Document document, string filePath)
        {
            File.WriteAllText(filePath, string.Join("\f", document.Pages.Select(p => string.Join("\r\n", p.Lines) + "\r\n")));
        }
    }
}

namespace DataDynamics.ActiveReports.Export.Tiff
{
    public class TiffExport
    {
        /// <summary>One 100 dpi letter-size image a page, in one multi-page TIFF file.</summary>
        public void Export(Document.Document document, string filePath)
        {
            ImageCodecInfo codec = ImageCodecInfo.GetImageEncoders().First(c => c.MimeType == "image/tiff");
            List<Bitmap> pages = document.Pages.Select(p =>
            {
                Bitmap bitmap = new Bitmap(850, 1100);
                bitmap.SetResolution(100, 100);
                using (Graphics g = Graphics.FromImage(bitmap))
                {
                    g.Clear(Color.White);
                    p.Draw(g, new RectangleF(50, 50, 750, 1000));
                }
                return bitmap;
            }).ToList();
            try
            {
                EncoderParameters parameters = new EncoderParameters(1);
                parameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.MultiFrame);
                pages[0].Save(filePath, codec, parameters);
                parameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.FrameDimensionPage);
                foreach (Bitmap page in pages.Skip(1))
                    pages[0].SaveAdd(page, parameters);
                parameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.Flush);
                pages[0].SaveAdd(parameters);
            }
            finally
            {
                pages.ForEach(p => p.Dispose());
            }
        }
    }
}
