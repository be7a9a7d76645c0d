// Stand-in for the XmlDiffPatch library's XmlDiff (not served): the members PK testing (ZALDETIA.PKTesting) calls,
// the comparison done by XMLUnit.Core.
using System;
using System.Linq;
using System.Xml;
using Org.XmlUnit.Builder;
using Org.XmlUnit.Diff;

namespace Microsoft.XmlDiffPatch
{
    [Flags]
    public enum XmlDiffOptions
    {
        None = 0,
        IgnoreChildOrder = 1,
        IgnoreComments = 2
    }

    public enum XmlDiffAlgorithm
    {
        Precise
    }

    /// <summary>
    /// Compares two XML files. The differences go to the diffgram writer as one element each under
    /// xmldiff: difference with the kind, the two nodes' XPaths and values.
    /// </summary>
    public class XmlDiff
    {
        private readonly XmlDiffOptions options;

        public XmlDiff(XmlDiffOptions options)
        {
            this.options = options;
        }

        public XmlDiffAlgorithm Algorithm { get; set; }

        /// <summary>True when the files are the same under the options; the differences are written to diffgramWriter.</summary>
        public bool Compare(string sourceFile, string changedFile, bool bFragments, XmlWriter diffgramWriter)
        {
            DiffBuilder builder = DiffBuilder.Compare(Input.FromFile(sourceFile)).WithTest(Input.FromFile(changedFile)).IgnoreWhitespace();
            if ((options & XmlDiffOptions.IgnoreComments) != 0)
                builder = builder.IgnoreComments();
            if ((options & XmlDiffOptions.IgnoreChildOrder) != 0)
                // A sibling of the same name and the same content is the match; else the next one of that name.
                builder = builder.WithNodeMatcher(new DefaultNodeMatcher((c, t) => c.Name == t.Name && Canonical(c) == Canonical(t), ElementSelectors.ByName)).CheckForSimilar();
            Diff diff = builder.Build();

            diffgramWriter.WriteStartElement("xmldiff");
            foreach (Difference difference in diff.Differences.Where(d => d.Result == ComparisonResult.DIFFERENT))
            {
                Comparison comparison = difference.Comparison;
                diffgramWriter.WriteStartElement("difference");
                diffgramWriter.WriteAttributeString("type", comparison.Type.ToString());
                diffgramWriter.WriteAttributeString("source", comparison.ControlDetails.XPath ?? "");
                diffgramWriter.WriteAttributeString("sourceValue", Convert.ToString(comparison.ControlDetails.Value) ?? "");
                diffgramWriter.WriteAttributeString("changed", comparison.TestDetails.XPath ?? "");
                diffgramWriter.WriteAttributeString("changedValue", Convert.ToString(comparison.TestDetails.Value) ?? "");
                diffgramWriter.WriteEndElement();
            }
            diffgramWriter.WriteEndElement();
            diffgramWriter.Flush();
            return !diff.HasDifferences();
        }

        /// <summary>An element's name, attributes and content, its children in sorted order.</summary>
        private static string Canonical(XmlNode node)
        {
            if (node.NodeType != XmlNodeType.Element)
                return node.NodeType == XmlNodeType.Comment ? "" : node.Value.Trim();
            string attributes = string.Join(" ", node.Attributes.Cast<XmlAttribute>().Select(a => a.Name + "=" + a.Value).OrderBy(a => a, StringComparer.Ordinal));
            string children = string.Join("", node.ChildNodes.Cast<XmlNode>().Select(Canonical).OrderBy(c => c, StringComparer.Ordinal));
            return "<" + node.Name + " " + attributes + ">" + children + "</>";
        }
    }
}
