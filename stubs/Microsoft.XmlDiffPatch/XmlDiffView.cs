// Stand-in for the XmlDiffPatch library's XmlDiffView (not served): shows the differences that the
// stand-in XmlDiff wrote, as rows of a two-column HTML table (source, changed).
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Xml;

namespace Microsoft.XmlDiffPatch
{
    public class XmlDiffView
    {
        private readonly List<string[]> rows = new List<string[]>();

        /// <summary>Reads the differences of the diffgram that a comparison with the source document wrote.</summary>
        public void Load(XmlTextReader sourceXml, XmlTextReader diffgram)
        {
            rows.Clear();
            while (diffgram.Read())
            {
                if (diffgram.NodeType == XmlNodeType.Element && diffgram.Name == "difference")
                {
                    string type = diffgram.GetAttribute("type");
                    rows.Add(new[] { type + ": " + diffgram.GetAttribute("source") + " = " + diffgram.GetAttribute("sourceValue"),
                        type + ": " + diffgram.GetAttribute("changed") + " = " + diffgram.GetAttribute("changedValue") });
                }
            }
        }

        public void GetHtml(TextWriter htmlOutput)
        {
            foreach (string[] row in rows)
            {
                htmlOutput.WriteLine("<tr><td>" + WebUtility.HtmlEncode(row[0]) + "</td><td>" + WebUtility.HtmlEncode(row[1]) + "</td></tr>");
            }
        }
    }
}
