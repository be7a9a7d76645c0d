/*
 * Holds ordered rules that rewrite a column name during an NFRC ratings import, and moves those
 * rules to and from XML. TransformColumnName walks a rule list from front to back, feeding each
 * rule's output into the next, until a stop rule matches. LoadFromXMLNode rebuilds a list from the
 * children of a ColumnNameTransformations element.
 * ConstructNFRCRatingsColumnNameTransformationsNode writes such an element only when the list
 * differs from GetDefaultNFRCRatingsColumnNameTransformations. Because NFRCConfiguration reads a
 * missing element back as the defaults, the two methods together keep default settings out of the
 * stored XML.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Xml;

using WeltaRia;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Rule that transforms an imported column name
    /// </summary>
    public class ColumnNameTransformation
    {
        /// <summary>
        /// transformation type
        /// </summary>
        public ColumnNameTransformationType Type;
        /// <summary>
        /// before text
        /// </summary>
        public string BeforeText;
        /// <summary>
        /// after text
        /// </summary>
        public string AfterText;

        /// <summary>
        /// Constructor
        /// </summary>
        public ColumnNameTransformation(string BeforeText, string AfterText, ColumnNameTransformationType Type)
        {
            this.BeforeText = BeforeText;
            this.AfterText = AfterText;
            this.Type = Type;
        }

        /// <summary>
        /// Constructor
        /// </summary>
        public ColumnNameTransformation(ColumnNameTransformation Copied)
        {
            // Field-by-field copy, so later changes to the copy's fields do not reach Copied.
            this.BeforeText = Copied.BeforeText;
            this.AfterText = Copied.AfterText;
            this.Type = Copied.Type;
        }

        /// <summary>
        /// Reads the transformations from the child elements of the node that was passed in.
        /// Returns null if the node is missing or empty.
        /// </summary>
        /// <param name="ColumnNameTransformationsNode"></param>
        /// <returns></returns>
        public static List<ColumnNameTransformation> LoadFromXMLNode(XmlNode ColumnNameTransformationsNode)
        {
            // Reply stays null for a null node or one with no children, so callers can tell
            // "nothing stored" apart from a real list and substitute the defaults.
            List<ColumnNameTransformation> Reply = null;
            if (ColumnNameTransformationsNode != null && ColumnNameTransformationsNode.ChildNodes.Count > 0)
            {
                Reply = new List<ColumnNameTransformation>();
                foreach (XmlNode ColumnNameTransformationNode in ColumnNameTransformationsNode.ChildNodes)
                {
                    // Only elements become rules; comments, whitespace and text nodes among the
                    // children are skipped.
                    if (ColumnNameTransformationNode.NodeType == XmlNodeType.Element)
                    {
                        // A child without a before or type attribute gets null from the indexer,
                        // so this line or the next throws NullReferenceException; a type name that
                        // is not a ColumnNameTransformationType member makes Enum.Parse throw.
                        string beforeText = ColumnNameTransformationNode.Attributes["before"].Value;
                        string afterText = string.Empty;
                        ColumnNameTransformationType type = (ColumnNameTransformationType)Enum.Parse(typeof(ColumnNameTransformationType), ColumnNameTransformationNode.Attributes["type"].Value);
                        // The three stop types never use AfterText, so their after attribute is
                        // not required and they get an empty string; every other type must carry
                        // an after attribute.
                        if (type != ColumnNameTransformationType.ContainsStopProcessing
                            && type != ColumnNameTransformationType.ExactStopProcessing
                            && type != ColumnNameTransformationType.StartsWithStopProcessing)
                        {
                            afterText = ColumnNameTransformationNode.Attributes["after"].Value;
                        }
                        Reply.Add(new ColumnNameTransformation(beforeText, afterText, type));
                    }
                }
            }

            return Reply;
        }

        /// <summary>
        /// Appends the transformations to the document element unless they match the defaults
        /// </summary>
        /// <param name="Transformations"></param>
        /// <param name="XMLDocument"></param>
        public static void ConstructNFRCRatingsColumnNameTransformationsNode(List<ColumnNameTransformation> Transformations, XmlDocument XMLDocument)
        {

            // Transformations must not be null, since its Count is read next. Defaults are rebuilt
            // on every call, so the comparison cannot be affected by edits to a list handed out
            // earlier.
            List<ColumnNameTransformation> Defaults = GetDefaultNFRCRatingsColumnNameTransformations();

            //Only save the changes if the Transformations List is different than the DEfault
            bool sameAsDefaults = (Transformations.Count == Defaults.Count);
            // Equality is positional: the same rules in another order, or a null AfterText where
            // the default has an empty string, count as different and get saved.
            if (sameAsDefaults)
            {
                for (int i = 0; i < Transformations.Count; i++)
                {
                    ColumnNameTransformation Default = Defaults[i];
                    ColumnNameTransformation DataModel = Transformations[i];

                    if (Default.Type != DataModel.Type
                        || Default.BeforeText != DataModel.BeforeText
                        || Default.AfterText != DataModel.AfterText)
                    {
                        sameAsDefaults = false;
                        break;
                    }
                }
            }

            XmlElement schemaTransformationsNode = null;
            // When the list matches the defaults nothing is appended, and the missing element is
            // read back as the defaults. An empty list differs from the eight defaults and is
            // written as an empty element, but LoadFromXMLNode returns null for it, so it also
            // comes back as the defaults.
            if (!sameAsDefaults)
            {
                schemaTransformationsNode = XMLDocument.CreateElement("ColumnNameTransformations");
                foreach (ColumnNameTransformation Transformation in Transformations)
                {
                    XmlElement schemaTransformationNode = XMLDocument.CreateElement("ColumnNameTransformation");
                    schemaTransformationNode.SetAttribute("type", Transformation.Type.ToString());
                    // Null texts are written as empty attributes, so loading always finds before
                    // and after present. A stop rule's after attribute is written here even though
                    // loading ignores it.
                    schemaTransformationNode.SetAttribute("before", Transformation.BeforeText ?? string.Empty);
                    schemaTransformationNode.SetAttribute("after", Transformation.AfterText ?? string.Empty);
                    schemaTransformationsNode.AppendChild(schemaTransformationNode);
                }
                // Requires a document that already has a root element; NFRCConfiguration.XMLText
                // appends one before calling here.
                XMLDocument.DocumentElement.AppendChild(schemaTransformationsNode);
            }
        }

        /// <summary>
        /// Default transformations for NFRC ratings column names
        /// </summary>
        /// <returns></returns>
        public static List<ColumnNameTransformation> GetDefaultNFRCRatingsColumnNameTransformations()
        {

            // Order matters because each rule sees the previous rule's output. Example: "Gap Fill
            // %" does not match the first rule, loses its spaces to become "GapFill%", then gets
            // "Pct" for "%", giving "GapFillPct". "Emissivity_1" loses the underscore to become
            // "Emissivity1", then gets the prefix rule, giving "EmissivitySurface1". The stop rule
            // before it keeps a name already beginning with EmissivitySurface from becoming
            // "EmissivitySurfaceSurface1".
            List<ColumnNameTransformation> Ret = new List<ColumnNameTransformation>();
            Ret.Add(new ColumnNameTransformation("Gap_Fill___", "GapFillPct", ColumnNameTransformationType.StringReplacement));
            Ret.Add(new ColumnNameTransformation(" ", string.Empty, ColumnNameTransformationType.StringReplacement));
            Ret.Add(new ColumnNameTransformation("%", "Pct", ColumnNameTransformationType.StringReplacement));
            Ret.Add(new ColumnNameTransformation("_", string.Empty, ColumnNameTransformationType.StringReplacement));
            Ret.Add(new ColumnNameTransformation("DoorDecription", "DoorDescription", ColumnNameTransformationType.ExactReplacement));
            Ret.Add(new ColumnNameTransformation("EmissivitySurface", string.Empty, ColumnNameTransformationType.StartsWithStopProcessing));
            Ret.Add(new ColumnNameTransformation("Emissivity", "EmissivitySurface", ColumnNameTransformationType.StartsWithReplacement));
            Ret.Add(new ColumnNameTransformation("FillPct", "GapFillPct", ColumnNameTransformationType.StartsWithReplacement));
            return Ret;
        }

        /// <summary>
        /// Maps each type to the label shown to the user; a value outside the six listed cases
        /// gives an empty string.
        /// </summary>
        public static string GetReadableColumnNameTransformationType(ColumnNameTransformationType Type)
        {
            string Reply = string.Empty;
            switch (Type)
            {
                case ColumnNameTransformationType.ContainsStopProcessing:
                    Reply = "Stop if contains";
                    break;
                case ColumnNameTransformationType.ExactStopProcessing:
                    Reply = "Stop if equals";
                    break;
                case ColumnNameTransformationType.StartsWithStopProcessing:
                    Reply = "Stop if starts with";
                    break;
                case ColumnNameTransformationType.ExactReplacement:
                    Reply = "Replace full text";
                    break;
                case ColumnNameTransformationType.StartsWithReplacement:
                    Reply = "Replace prefix";
                    break;
                case ColumnNameTransformationType.StringReplacement:
                    Reply = "Replace text";
                    break;
                default:
                    break;
            }
            return Reply;
        }

        /// <summary>
        /// Applies the transformations in order to a column name
        /// </summary>
        /// <param name="OriginalColumnName"></param>
        /// <param name="ColumnNameTransformations"></param>
        /// <returns></returns>
        public static string TransformColumnName(string OriginalColumnName, System.Collections.Generic.IEnumerable<ColumnNameTransformation> ColumnNameTransformations)
        {
            // The name is threaded through the rules in sequence; with a null list it comes back
            // unchanged.
            string newColumnName = OriginalColumnName;
            bool stopProcessing = false;

            if (ColumnNameTransformations != null)
            {
                foreach (ColumnNameTransformation transformation in ColumnNameTransformations)
                {
                    string beforeText = transformation.BeforeText;
                    string afterText = transformation.AfterText;
                    switch (transformation.Type)
                    {
                        case ColumnNameTransformationType.ExactReplacement:
                            if (newColumnName == beforeText)
                            {
                                newColumnName = afterText;
                            }
                            break;
                        case ColumnNameTransformationType.StringReplacement:
                            {
                                // Replaces every occurrence. An empty BeforeText makes
                                // string.Replace throw ArgumentException and a null one throws
                                // ArgumentNullException; a null AfterText simply removes the
                                // matches.
                                newColumnName = newColumnName.Replace(beforeText, afterText);
                                break;
                            }
                        case ColumnNameTransformationType.StartsWithReplacement:
                            // Example: "FillPct2", with before "FillPct" and after "GapFillPct",
                            // keeps the remainder "2" and gives "GapFillPct2". When the name
                            // equals the prefix exactly, the result is just AfterText.
                            if (newColumnName.StartsWith(beforeText))
                            {
                                if (newColumnName.Length > beforeText.Length)
                                {
                                    newColumnName = afterText + newColumnName.Substring(beforeText.Length);
                                }
                                else
                                {
                                    newColumnName = afterText;
                                }
                            }
                            break;
                        case ColumnNameTransformationType.ContainsStopProcessing:
                            // Stop rules never change the name. A match ends the loop below, so no
                            // later rule runs; a miss sets the flag back to false and processing
                            // continues.
                            stopProcessing = newColumnName.Contains(beforeText);
                            break;
                        case ColumnNameTransformationType.ExactStopProcessing:
                            stopProcessing = (newColumnName == beforeText);
                            break;
                        case ColumnNameTransformationType.StartsWithStopProcessing:
                            stopProcessing = newColumnName.StartsWith(beforeText);
                            break;
                        default:
                            break;
                    }
                    if (stopProcessing)
                    {
                        break;
                    }
                }
            }

            return newColumnName;
        }

    }
}
