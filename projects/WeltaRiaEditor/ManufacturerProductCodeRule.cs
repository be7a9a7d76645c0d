using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Rule for extracting a product code from an SKU based on a regular expression.
    /// </summary>
    public class ManufacturerProductCodeRule
    {
        #region Properties
        /// <summary>
        /// Is this rule enabled?
        /// </summary>
        public bool Enabled = true;
        /// <summary>
        /// Restricts this rule to a subset of Manufacturer IDs. If not specified, this rule applies to all Manufacturer IDs.
        /// </summary>
        public List<string> ManufacturerCodes;
        /// <summary>
        /// Restricts this rule to a subset of Product Lines. If not specified, this rule applies to all Product Lines.
        /// </summary>
        public List<string> ProductLines;
        /// <summary>
        /// Product codes may have restrictions on what delimiters they fall between.
        /// </summary>
        public string Delimiter;
        /// <summary>
        /// Which piece of an SKU, when split by a Delimiter, should be saved into the product code?
        /// </summary>
        public int DelimiterPiece;
        /// <summary>
        /// Specifies whether a rule performs a static search or a regular expression search
        /// </summary>
        public ManufacturerProductCodeRuleSearchType SearchType;
        /// <summary>
        /// Regex used for this searching, if SearchType is set to Regex
        /// </summary>
        public Regex SearchRegex;
        /// <summary>
        /// The string used to find a product code in an SKU. Can be a regular expression string if SearchType is set to "Regex"
        /// </summary>
        public string SearchValue;
        /// <summary>
        /// Which extra code# property does this rule override?
        /// </summary>
        public int ExtraCodeNumber;
        /// <summary>
        /// Represents the different methods of saving values
        /// </summary>
        public ManufacturerProductCodeRuleSaveType SaveType;
        /// <summary>
        /// Written to XML only when non-empty.
        /// </summary>
        public string SaveValue;
        /// <summary>
        /// Whether or not to replace the found portion of the input string with the ReplacementValue.
        /// This would generally be true for a prefix or suffix being found.
        /// </summary>
        public bool DoReplacement;
        /// <summary>
        /// Represents the replacement string when doing a regex based replacement
        /// </summary>
        public string ReplacementValue;
        #endregion

        #region Constructors
        /// <summary>
        /// Default constructor.
        /// </summary>
        public ManufacturerProductCodeRule()
        {
        }

        /// <summary>
        /// This creates a copy of an existing ManufacturerProductCodeRule, maintaining all the settings for that rule.
        /// </summary>
        /// <param name="Copied">A rule to copy.</param>
        public ManufacturerProductCodeRule(ManufacturerProductCodeRule Copied)
        {
            // The lists are copied so that editing the copy's restrictions leaves the original
            // unchanged. Null is kept as null so the copy still applies to every manufacturer or
            // product line.
            this.ManufacturerCodes = Copied.ManufacturerCodes == null ? null : new List<string>(Copied.ManufacturerCodes);
            this.ProductLines = Copied.ProductLines == null ? null : new List<string>(Copied.ProductLines);
            this.Delimiter = Copied.Delimiter;
            this.DelimiterPiece = Copied.DelimiterPiece;
            this.SearchType = Copied.SearchType;
            // The same Regex instance is shared rather than rebuilt; Regex objects are immutable,
            // so this is harmless.
            this.SearchRegex = Copied.SearchRegex;
            this.SearchValue = Copied.SearchValue;
            this.ExtraCodeNumber = Copied.ExtraCodeNumber;
            this.SaveType = Copied.SaveType;
            this.SaveValue = Copied.SaveValue;
            this.DoReplacement = Copied.DoReplacement;
            this.ReplacementValue = Copied.ReplacementValue;
            this.Enabled = Copied.Enabled;
        }
        #endregion

        #region Computed properties
        public bool UsesDelimitedPiece
        {
            get
            {
                // DelimiterPiece defaults to 0, so setting only a Delimiter already selects the
                // first piece. A negative piece switches delimited splitting off even when a
                // Delimiter is set.
                return !String.IsNullOrEmpty(this.Delimiter) && this.DelimiterPiece >= 0;
            }
        }
        #endregion
        #region Methods
        /// <summary>
        /// Gets a list of ManufacturerProductCodeRules based on a manufacturer and product line combination.
        /// </summary>
        /// <param name="BaseRules">The source rules.</param>
        /// <param name="ManufacturerIdentifier">Identifies the manufacturer the product line belongs to.</param>
        /// <param name="ProductLine">Identifies the product line.</param>
        /// <returns>Returns a subset of rules that apply to the specified manufacturer and/or product line.</returns>
        public static List<ManufacturerProductCodeRule> GetRulesForProductLine(List<ManufacturerProductCodeRule> BaseRules, string ManufacturerIdentifier, string ProductLine)
        {
            List<ManufacturerProductCodeRule> ProductSubsetRules = new List<ManufacturerProductCodeRule>();
            // Disabled rules are skipped. The result keeps the order of BaseRules. A null
            // BaseRules throws.
            foreach (ManufacturerProductCodeRule CurrentRule in BaseRules)
            {
                if (!CurrentRule.Enabled)
                    continue;
                // A null list means no restriction, while an empty list matches nothing.
                // List.Contains compares strings exactly, so "abc" does not match "ABC".
                if(CurrentRule.ManufacturerCodes == null || CurrentRule.ManufacturerCodes.Contains(ManufacturerIdentifier))
                {
                    if (CurrentRule.ProductLines == null || CurrentRule.ProductLines.Contains(ProductLine))
                    {
                        ProductSubsetRules.Add(CurrentRule);
                    }
                }
            }
            return ProductSubsetRules;
        }
        #endregion
        #region Xml
        /// <summary>
        /// Constructs an XML node that will hold a list of Manufacturer/Product code rules, and appends it to the passed in XMLdoc.
        /// </summary>
        /// <param name="Rules">A list of manufacturer product code rules to write.</param>
        /// <param name="XMLDocument">The XMLDocument to construct a new node and append it to.</param>
        public static void ConstructManufacturerProductCodeRulesNode(List<ManufacturerProductCodeRule> Rules, XmlDocument XMLDocument)
        {
            // With no rules, no element is written at all, and loading code has to cope with the
            // element being absent. XMLDocument must already have a root element.
            if (Rules != null && Rules.Count > 0)
            {
                XmlElement RulesNode = XMLDocument.CreateElement("ManufacturerProductCodeRules");
                foreach (ManufacturerProductCodeRule CurrentRule in Rules)
                {
                    XmlElement RuleNode = XMLDocument.CreateElement("Rule");
                    // Delimiter and piece are written only as a pair. A rule with a delimiter but
                    // a negative piece reloads with no delimiter and a piece of 0.
                    if (CurrentRule.UsesDelimitedPiece)
                    {
                        RuleNode.SetAttribute("delimiter", CurrentRule.Delimiter);
                        RuleNode.SetAttribute("piece", CurrentRule.DelimiterPiece.ToString());
                    }
                    // Enums are stored as their numeric value. Enum.Parse accepts numeric strings,
                    // so renaming enum members keeps old files readable, but renumbering them does
                    // not.
                    RuleNode.SetAttribute("searchtype", Convert.ToInt32(CurrentRule.SearchType).ToString());
                    RuleNode.SetAttribute("searchvalue", CurrentRule.SearchValue);
                    RuleNode.SetAttribute("savetype", Convert.ToInt32(CurrentRule.SaveType).ToString());
                    // An empty SaveValue is not written, so it reloads as null rather than "".
                    if (!String.IsNullOrEmpty(CurrentRule.SaveValue))
                        RuleNode.SetAttribute("savevalue", CurrentRule.SaveValue);
                    if (CurrentRule.ExtraCodeNumber > 0)
                        RuleNode.SetAttribute("extracode", CurrentRule.ExtraCodeNumber.ToString());
                    // bool.ToString writes "True" or "False". bool.Parse reads these back
                    // regardless of case.
                    RuleNode.SetAttribute("replace", CurrentRule.DoReplacement.ToString());
                    // ReplacementValue is dropped whenever DoReplacement is false, so it does not
                    // survive a save and load in that state.
                    if (CurrentRule.DoReplacement && !String.IsNullOrEmpty(CurrentRule.ReplacementValue))
                        RuleNode.SetAttribute("replacevalue", CurrentRule.ReplacementValue);
                    // Only a disabled rule gets this attribute. On load, a missing attribute
                    // leaves Enabled at its default of true.
                    if (!CurrentRule.Enabled)
                        RuleNode.SetAttribute("enabled", CurrentRule.Enabled.ToString());
                    // An empty list is still written as an empty element. It reloads as an empty
                    // list, not null, so the rule keeps matching nothing.
                    if (CurrentRule.ManufacturerCodes != null)
                    {
                        XmlElement MfrCodesNode = XMLDocument.CreateElement("ManufacturerCodes");
                        foreach (String CurrentManufacturerCode in CurrentRule.ManufacturerCodes)
                        {
                            XmlElement MfrNode = XMLDocument.CreateElement("Mfr");
                            MfrNode.InnerText = CurrentManufacturerCode;
                            MfrCodesNode.AppendChild(MfrNode);
                        }
                        RuleNode.AppendChild(MfrCodesNode);
                    }
                    if (CurrentRule.ProductLines != null)
                    {
                        XmlElement PLCodesNode = XMLDocument.CreateElement("ProductLines");
                        foreach (String CurrentProductLine in CurrentRule.ProductLines)
                        {
                            XmlElement PLCodeNode = XMLDocument.CreateElement("PL");
                            PLCodeNode.InnerText = CurrentProductLine;
                            PLCodesNode.AppendChild(PLCodeNode);
                        }
                        RuleNode.AppendChild(PLCodesNode);
                    }

                    RulesNode.AppendChild(RuleNode);
                }
                XMLDocument.DocumentElement.AppendChild(RulesNode);
            }
        }

        /// <summary>
        /// Instantiates a list of rules from an XML node.
        /// </summary>
        /// <param name="TopLevelNode">The XML node from which to create a rule list.</param>
        /// <param name="OutputRules">A list of rules that were read from the Xml Document.</param>
        public static void LoadFromXMLNode(XmlNode TopLevelNode, List<ManufacturerProductCodeRule> OutputRules)
        {
            // Every element child is read as a rule, whatever its name. Non-element nodes such as
            // comments and whitespace are skipped.
            foreach (XmlNode CurrentNode in TopLevelNode.ChildNodes)
            {
                if (CurrentNode.NodeType == XmlNodeType.Element)
                {
                    ManufacturerProductCodeRule OutputRule = new ManufacturerProductCodeRule();
                    foreach (XmlAttribute CurrentAttribute in CurrentNode.Attributes)
                    {
                        String AttributeValue = CurrentAttribute.Value;
                        // Unknown attribute names are ignored. Malformed numbers, booleans or enum
                        // values make the Parse calls throw.
                        switch (CurrentAttribute.Name)
                        {
                            case "delimiter":
                                OutputRule.Delimiter = AttributeValue;
                                break;
                            case "piece":
                                OutputRule.DelimiterPiece = Int32.Parse(AttributeValue);
                                break;
                            case "searchtype":
                                OutputRule.SearchType = (ManufacturerProductCodeRuleSearchType)Enum.Parse(typeof(ManufacturerProductCodeRuleSearchType), AttributeValue);
                                break;
                            case "searchvalue":
                                OutputRule.SearchValue = AttributeValue;
                                break;
                            case "savetype":
                                OutputRule.SaveType = (ManufacturerProductCodeRuleSaveType)Enum.Parse(typeof(ManufacturerProductCodeRuleSaveType), AttributeValue);
                                break;
                            case "savevalue":
                                OutputRule.SaveValue = AttributeValue;
                                break;
                            case "extracode":
                                OutputRule.ExtraCodeNumber = Int32.Parse(AttributeValue);
                                break;
                            case "replace":
                                OutputRule.DoReplacement = bool.Parse(AttributeValue);
                                break;
                            case "replacevalue":
                                OutputRule.ReplacementValue = AttributeValue;
                                break;
                            case "enabled":
                                OutputRule.Enabled = bool.Parse(AttributeValue);
                                break;
                        }
                    }
                    // Built only after every attribute is read, because XML attribute order is not
                    // fixed and the regex needs the final SearchType and SearchValue. A regex rule
                    // with no searchvalue attribute makes the Regex constructor throw on null.
                    if (OutputRule.SearchType == ManufacturerProductCodeRuleSearchType.Regex)
                    {
                        OutputRule.SearchRegex = new Regex(OutputRule.SearchValue);
                    }
                    else if (OutputRule.SaveType == ManufacturerProductCodeRuleSaveType.Group)
                    {
                        // Throwing here stops the whole load, but rules already added to
                        // OutputRules by earlier iterations stay in the list.
                        throw new Exception("Save type of Group only available for Regex rules");
                    }
                    foreach (XmlNode ChildNode in CurrentNode.ChildNodes)
                    {
                        // If either list element appears more than once, the last one wins. Item
                        // elements are read by position, not by name.
                        if (ChildNode.NodeType == XmlNodeType.Element && (ChildNode.Name == "ManufacturerCodes" || ChildNode.Name == "ProductLines"))
                        {
                            List<String> NewList = new List<string>();
                            foreach (XmlNode ItemNode in ChildNode.ChildNodes)
                            {
                                if (ItemNode.NodeType == XmlNodeType.Element)
                                {
                                    NewList.Add(ItemNode.InnerText);
                                }
                            }
                            if (ChildNode.Name == "ManufacturerCodes")
                                OutputRule.ManufacturerCodes = NewList;
                            else
                                OutputRule.ProductLines = NewList;
                        }
                    }

                    OutputRules.Add(OutputRule);
                }
            }
        }
        #endregion
    }
}
