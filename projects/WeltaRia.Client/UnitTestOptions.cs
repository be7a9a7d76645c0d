using TormeVex;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;

namespace WeltaRia
{
    /// <summary>
    /// UnitTestOptions represents overall settings and options for Unit Testing for a PKWeb installation.
    /// </summary>
    public class UnitTestOptions
    {
        private WindowsetTestCaseList _windowsetTestCases = new WindowsetTestCaseList();
        private QuickCodeTestCaseList _quickCodeTestCases = new QuickCodeTestCaseList();
        private QuickCodeTestCaseList _configuredPartTestCases = new QuickCodeTestCaseList();


        /// <summary>
        /// Default constructor.
        /// </summary>
        public UnitTestOptions()
        {
            // -1 marks options that have no database row yet.
            UnitTestTemplateID = -1;
            Name = "";
            Active = true;
            ConformanceRules = new PKConformanceRules.PKConformanceRuleList();
            AutomatedTestingReportID = null;
            // This is the enum's zero value, which is also what ConfiguratorContext serializes as
            // when never set.
            ConfiguratorContext = default(WebConfiguratorContext);
        }

        /// <summary>
        /// Used to store the DB ID of the UnitTestOptions
        /// </summary>
        public int UnitTestTemplateID { get; set; }

        /// <summary>
        /// Used to name the UnitTestOptions
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Determines whether the UTO is active or not 
        /// </summary>
        public bool Active { get; set; }

        /// <summary>
        /// Gets or sets the user ID or users with right to access unit test studies
        /// </summary>
        public Guid UserID { get; set; }

        /// <summary>
        /// Gets or sets the list of windowsets to test
        /// </summary>
        public List<WindowSetData> WindowSets { get; set; }

        /// <summary>
        /// Gets or sets the flag to do remote deployment or local deployment.
        /// </summary>
        public bool Remote { get; set; }

        /// <summary>
        /// Gets or sets the data acess type for the local PK data access
        /// </summary>
        public LocalDataAccessTypes DataAccessType { get; set; }

        /// <summary>
        /// Gets or sets the type of compliled PK DLL when data access type is a compiled dll data access.
        /// </summary>
        public CompiledPKDLLTypes CompiledPKDLLType { get; set; }

        /// <summary>
        /// Gets or sets the PK cache object with all PK library data
        /// </summary>
        public PKDataCache PKCache { get; set; }

        /// <summary>
        /// Gets or sets the brand ID.
        /// </summary>
        public int BrandID { get; set; }

        /// <summary>
        /// Gets or sets the specific user quote object
        /// </summary>
        public PreloadedUserClientQuote UserClientQuote { get; set; }

        /// <summary>
        /// Gets or sets the unit test parent client ID
        /// </summary>
        public Guid ClientID { get; set; }

        /// <summary>
        /// Represents the number of configurations that will be performed.
        /// </summary>
        public int NumberOfConfigurations { get; set; }

        /// <summary>
        /// Gets or sets whether the infeasible(hard limitation) results should be included in the report
        /// </summary>
        public bool ShowHardLimitations { get; set; }

        /// <summary>
        /// Gets or sets whether soft limitations should be included in the report
        /// </summary>
        public bool ShowSoftLimitations { get; set; }

        /// <summary>
        /// If true then test only those units for which the VisibleOnTree ConfigUnit Property is true.
        /// </summary>
        public bool UnitVisibleOnTreeOnly { get; set; }

        /// <summary>
        /// Determines whether the standards checking is done.
        /// </summary>
        public bool CheckStandards { get; set; }

        /// <summary>
        /// Determines whether the BOM iss to be generated.
        /// </summary>
        public bool BomGeneration { get; set; }

        /// <summary>
        /// Whether to test the CallSize in the Range.
        /// </summary>
        public bool CallSizeVsLimitationRange { get; set; }

        /// <summary>
        /// Whether to test the Leadtimes which includes Typical, Minimum and Maximum leadtimes.
        /// </summary>
        public bool LeadtimeCalculations { get; set; }

        /// <summary>
        /// Gets or sets the conformance rules for this user - client - unit test object
        /// </summary>
        public PKConformanceRules.PKConformanceRuleList ConformanceRules { get; set; }

        /// <summary>
        /// Returns or sets the report ID for the automated testing reporting layout.
        /// </summary>
        public int? AutomatedTestingReportID { get; set; }

        /// <summary>
        /// Returns or sets the email recipients to be used for automated testing
        /// </summary>
        public string AutomatedTestingReportEmailRecipients { get; set; }

        /// <summary>
        /// Returns or sets the email from email address to be used for automated testing
        /// </summary>
        public string AutomatedTestingReportFromEmailAddress { get; set; }

        /// <summary>
        /// Returns or sets the email subject to be used for automated testing
        /// </summary>
        public string AutomatedTestingReportEmailSubject { get; set; }

        /// <summary>
        /// Gets the list of all windowset test case configurations to run.  This
        /// stores the WindowSetID, and all of the number wide options to test 
        /// for each windowset.
        /// </summary>
        public WindowsetTestCaseList WindowsetTestCases
        {
            get
            {
                return this._windowsetTestCases;
            }
        }

        /// <summary>
        /// Gets the list of all quickcode test case configurations to run.
        /// </summary>
        public QuickCodeTestCaseList QuickCodeTestCases
        {
            get
            {
                return this._quickCodeTestCases;
            }
        }

        /// <summary>
        /// Gets the list of all configured part test case configurations to run.
        /// </summary>
        public QuickCodeTestCaseList ConfiguredPartTestCases
        {
            get
            {
                return this._configuredPartTestCases;
            }
        }

        /// <summary>
        /// Returns or sets the username tied to the UserID.
        /// </summary>
        public string UserName { get; set; }

        /// <summary>
        /// Returns or sets the client name tied to the ClientID.
        /// </summary>
        public string ClientName { get; set; }

        /// <summary>
        /// Returns or sets whether to use the raptordb in WebRaptor for Hangers
        /// and ENG specs.
        /// </summary>
        public bool UseRaptorDB { get; set; }

        /// <summary>
        /// Gets or sets the configurator context type.  This is only used by PKWeb
        /// where the uni tests are done with an administrator user
        /// </summary>
        public WebConfiguratorContext ConfiguratorContext { get; set; }
        
        /// <summary>
        /// Generate XML serializable object for this object.
        /// </summary>
        /// <returns>XML serializable string</returns>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter xwUnit = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            xwUnit.WriteStartElement("UnitTestTemplate");

            xwUnit.WriteStartElement("BomGeneration");
            xwUnit.WriteString(this.BomGeneration.ToString());
            xwUnit.WriteEndElement();
            xwUnit.WriteStartElement("CallSizeVsLimitationRange");
            xwUnit.WriteString(this.CallSizeVsLimitationRange.ToString());
            xwUnit.WriteEndElement();

            xwUnit.WriteStartElement("CheckStandards");
            xwUnit.WriteString(this.CheckStandards.ToString());
            xwUnit.WriteEndElement();
            xwUnit.WriteStartElement("ClientID");
            xwUnit.WriteString(this.ClientID.ToString());
            xwUnit.WriteEndElement();
            xwUnit.WriteStartElement("LeadtimeCalculations");
            xwUnit.WriteString(this.LeadtimeCalculations.ToString());
            xwUnit.WriteEndElement();
            xwUnit.WriteStartElement("Name");
            xwUnit.WriteString(this.Name);
            xwUnit.WriteEndElement();
            xwUnit.WriteStartElement("NumberOfConfigurations");
            xwUnit.WriteString(this.NumberOfConfigurations.ToString());
            xwUnit.WriteEndElement();

            xwUnit.WriteStartElement("ShowHardLimitations");
            xwUnit.WriteString(this.ShowHardLimitations.ToString());
            xwUnit.WriteEndElement();
            xwUnit.WriteStartElement("ShowSoftLimitations");
            xwUnit.WriteString(this.ShowSoftLimitations.ToString());
            xwUnit.WriteEndElement();

            xwUnit.WriteStartElement("UnitVisibleOnTreeOnly");
            xwUnit.WriteString(this.UnitVisibleOnTreeOnly.ToString());
            xwUnit.WriteEndElement();

            xwUnit.WriteStartElement("UserID");
            xwUnit.WriteString(this.UserID.ToString());
            xwUnit.WriteEndElement();

            // WindowsetTestCases
            xwUnit.WriteStartElement("WindowsetTestCases");
            // The nested list writes its own XML fragment, which is inserted raw so its elements
            // nest inside this wrapper rather than being escaped as text.
            xwUnit.WriteRaw(this.WindowsetTestCases.GetSerialization());
            xwUnit.WriteEndElement();

            // QuickCodeTestCases
            xwUnit.WriteStartElement("QuickCodeTestCases");
            xwUnit.WriteRaw(this.QuickCodeTestCases.GetSerialization());
            xwUnit.WriteEndElement();

            // ConfiguredPartTestCases
            xwUnit.WriteStartElement("ConfiguredPartTestCases");
            xwUnit.WriteRaw(this.ConfiguredPartTestCases.GetSerialization());
            xwUnit.WriteEndElement();

            // ADDITIONAL INFORMATION
            xwUnit.WriteStartElement("UserName");
            // A null UserName or ClientName writes an empty element, which loads back as an empty
            // string rather than null.
            xwUnit.WriteString(this.UserName);
            xwUnit.WriteEndElement();

            xwUnit.WriteStartElement("ClientName");
            xwUnit.WriteString(this.ClientName);
            xwUnit.WriteEndElement();

            // conformance rules are written as raw xml
            xwUnit.WriteRaw(this.ConformanceRules.GetSerialization());

            xwUnit.WriteStartElement("AutomatedTestingReportID");
            // A null report ID is written as an empty element, and the loader leaves the ID unset
            // when the text is empty.
            if (this.AutomatedTestingReportID.HasValue)
            {
                xwUnit.WriteString(this.AutomatedTestingReportID.Value.ToString());
            }
            xwUnit.WriteEndElement();

            // Automated Testing Report Email Recipients
            xwUnit.WriteElementString("AutomatedTestingReportEmailRecipients", this.AutomatedTestingReportEmailRecipients);

            // Automated Testing Report FromEmail Address
            xwUnit.WriteElementString("AutomatedTestingReportFromEmailAddress", this.AutomatedTestingReportFromEmailAddress);

            // Automated Testing Report Email Subject
            xwUnit.WriteElementString("AutomatedTestingReportEmailSubject", this.AutomatedTestingReportEmailSubject);

            // ConfiguratorContext
            xwUnit.WriteElementString("ConfiguratorContext", ((int)this.ConfiguratorContext).ToString());

            // BrandID
            xwUnit.WriteElementString("BrandID", this.BrandID.ToString());
            // Remote, DataAccessType, CompiledPKDLLType, PKCache, WindowSets, UserClientQuote,
            // UseRaptorDB, Active and UnitTestTemplateID are not written, so they keep whatever
            // the instance already holds after a load.
            xwUnit.WriteEndElement(); //Unit Test Template

            xwUnit.Flush();
            xwUnit.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Load this instance of this object from given serialization string.
        /// </summary>
        /// <param name="sXML">XML serializable representation for this object</param>
        public void LoadSerialization(string sXML)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXML);
            XmlNode rootNode = doc.DocumentElement;
            this.LoadSerialization(rootNode);
        }

        /// <summary>
        /// Loads into this instance from an already parsed node. Every element up to the three test
        /// case lists is required, and a missing one throws; the elements after them are optional
        /// and leave the property unchanged when absent.
        /// </summary>
        public void LoadSerialization(XmlNode rootNode)
        {
            // Convert.ToBoolean accepts "True" and "False" in any letter case, matching
            // bool.ToString from the writer.
            this.BomGeneration = Convert.ToBoolean(rootNode.SelectSingleNode("BomGeneration").InnerText);
            this.CallSizeVsLimitationRange = Convert.ToBoolean(rootNode.SelectSingleNode("CallSizeVsLimitationRange").InnerText);
            this.CheckStandards = Convert.ToBoolean(rootNode.SelectSingleNode("CheckStandards").InnerText);
            // Throws if the text is empty or not a valid Guid format.
            this.ClientID = new Guid(rootNode.SelectSingleNode("ClientID").InnerText);
            this.LeadtimeCalculations = Convert.ToBoolean(rootNode.SelectSingleNode("LeadtimeCalculations").InnerText);
            this.Name = rootNode.SelectSingleNode("Name").InnerText;
            this.NumberOfConfigurations = Convert.ToInt32(rootNode.SelectSingleNode("NumberOfConfigurations").InnerText);
            this.ShowHardLimitations = Convert.ToBoolean(rootNode.SelectSingleNode("ShowHardLimitations").InnerText);
            this.ShowSoftLimitations = Convert.ToBoolean(rootNode.SelectSingleNode("ShowSoftLimitations").InnerText);
            this.UnitVisibleOnTreeOnly = Convert.ToBoolean(rootNode.SelectSingleNode("UnitVisibleOnTreeOnly").InnerText);
            this.UserID = new Guid(rootNode.SelectSingleNode("UserID").InnerText);
            // FirstChild must be the list element itself; any whitespace or comment node placed
            // before it would be passed instead, and the list's name check would silently load
            // nothing.
            this.WindowsetTestCases.Clear();
            this.WindowsetTestCases.LoadSerialization(rootNode.SelectSingleNode("WindowsetTestCases").FirstChild);
            this.QuickCodeTestCases.Clear();
            this.QuickCodeTestCases.LoadSerialization(rootNode.SelectSingleNode("QuickCodeTestCases").FirstChild);
            this.ConfiguredPartTestCases.Clear();
            this.ConfiguredPartTestCases.LoadSerialization(rootNode.SelectSingleNode("ConfiguredPartTestCases").FirstChild);
            // get the conformance rule info from the pieces that were left uninterpretted
            XmlNode rulesNode = rootNode.SelectSingleNode("PKConformanceRuleList");
            // Older or hand-written XML without rules keeps the rules already in ConformanceRules.
            if (rulesNode != null)
            {
                this.ConformanceRules.LoadSerialization(rulesNode);
            }
            // populate additional info
            XmlNode node = null;
            node = rootNode.SelectSingleNode("UserName");
            if (node != null)
            {
                this.UserName = Convert.ToString(node.InnerText);
            }
            node = rootNode.SelectSingleNode("ClientName");
            if (node != null)
            {
                this.ClientName = Convert.ToString(node.InnerText);
            }
            node = rootNode.SelectSingleNode("AutomatedTestingReportID");
            // An empty element means no report was chosen, so the ID is left as it was instead of
            // failing in Convert.ToInt32.
            if ((node != null) && (!string.IsNullOrEmpty(node.InnerText)))
            {
                this.AutomatedTestingReportID = Convert.ToInt32(node.InnerText);
            }
            node = rootNode.SelectSingleNode("AutomatedTestingReportEmailRecipients");
            if (node != null)
            {
                this.AutomatedTestingReportEmailRecipients = node.InnerText;
            }
            node = rootNode.SelectSingleNode("AutomatedTestingReportFromEmailAddress");
            if (node != null)
            {
                this.AutomatedTestingReportFromEmailAddress = node.InnerText;
            }
            node = rootNode.SelectSingleNode("AutomatedTestingReportEmailSubject");
            if (node != null)
            {
                this.AutomatedTestingReportEmailSubject = node.InnerText;
            }
            node = rootNode.SelectSingleNode("ConfiguratorContext");
            if (node != null)
            {
                // An undefined number is accepted by Enum.Parse and gives a value outside the
                // named members; text that is neither a number nor a member name throws.
                this.ConfiguratorContext = (WebConfiguratorContext)Enum.Parse(typeof(WebConfiguratorContext), node.InnerText);
            }
            node = rootNode.SelectSingleNode("BrandID");
            if (node != null)
            {
                this.BrandID = Convert.ToInt32(node.InnerText);
            }
        }
    }

    /// <summary>
    /// WindowsetTestCase represents the testing criteria for windowsets.  It consists of a WindowSetID as well as the list of 
    /// NumberWide options to test for the given windowset.
    /// </summary>
    public class WindowsetTestCase
    {
        private System.Int32 _windowSetID = -1;
        private List<int> _numberWideOptions = new List<int>();

        /// <summary>
        /// Gets or sets the windowset ID
        /// </summary>
        public System.Int32 WindowSetID
        {
            get
            {
                // Defaults to -1 until set or loaded.
                return this._windowSetID;
            }
            set
            {
                this._windowSetID = value;
            }
        }

        /// <summary>
        /// Gets the list of NumberWide options for testing the number wide results for the given windowset.
        /// </summary>
        public List<int> NumberWideOptions
        {
            get
            {
                // The list is exposed directly and cannot be replaced, so callers add and remove
                // options in place.
                return this._numberWideOptions;
            }
        }
    }

    /// <summary>
    /// WindowsetTestCaseList is the collection of windowset test cases.
    /// </summary>
    public class WindowsetTestCaseList : List<WindowsetTestCase>
    {
        /// <summary>
        /// Finds the test setup corresponding to the windowset id
        /// </summary>
        /// <param name="wsid">the windowset id</param>
        /// <returns></returns>
        public WindowsetTestCase FindByWindowsetID(int wsid)
        {
            // Returns the first match, so when IDs are duplicated later entries are never found;
            // null when none matches.
            foreach (WindowsetTestCase wstc in this)
            {
                if (wstc.WindowSetID == wsid)
                {
                    return wstc;
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the serialization of the WindowsetTestCaseList
        /// </summary>
        /// <returns></returns>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter xw = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            xw.WriteStartElement("WindowsetTestCaseList");

            foreach (WindowsetTestCase wstc in this)
            {
                xw.WriteStartElement("WindowsetTestCase");
                // Invariant culture keeps the number format the same on every machine so
                // int.TryParse on load reads it back.
                xw.WriteAttributeString("WSID", wstc.WindowSetID.ToString(System.Globalization.CultureInfo.InvariantCulture));

                // An empty options list writes no NumberWideOptions element, which the loader
                // reads back as an empty list.
                if (wstc.NumberWideOptions.Count > 0)
                {
                    xw.WriteStartElement("NumberWideOptions");
                    foreach (int value in wstc.NumberWideOptions)
                    {
                        xw.WriteStartElement("NumberWideOption");
                        xw.WriteAttributeString("Value", value.ToString(System.Globalization.CultureInfo.InvariantCulture));
                        xw.WriteEndElement();
                    }
                    xw.WriteEndElement();
                }
                
                xw.WriteEndElement();
            }
            xw.WriteEndElement(); 
            xw.Flush();
            xw.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Loads the serialization of the WindowsetTestCaseList from  the given xmlnode
        /// </summary>
        public void LoadSerialization(XmlNode node)
        {
            // Any other node name is silently ignored and leaves the list unchanged.
            if (node.Name == "WindowsetTestCaseList")
            {
                XmlAttribute attr = null;
                foreach (XmlNode tcNode in node.ChildNodes)
                {
                    WindowsetTestCase wstc = new WindowsetTestCase();
                    // An entry without a readable WSID is still added, keeping the default -1.
                    attr = tcNode.Attributes["WSID"];
                    if (attr != null)
                    {
                        int id = -1;
                        if (int.TryParse(attr.Value, out id))
                        {
                            wstc.WindowSetID = id;
                        }
                    }

                    // get the NumberWideOptions
                    XmlNode nwoNode = tcNode.SelectSingleNode("NumberWideOptions");
                    if (nwoNode != null)
                    {
                        foreach (XmlNode optNode in nwoNode.ChildNodes)
                        {
                            attr = optNode.Attributes["Value"];
                            if (attr != null)
                            {
                                int numberWide = -1;
                                // Option values that are not integers are dropped without error.
                                if (int.TryParse(attr.Value, out numberWide))
                                {
                                    wstc.NumberWideOptions.Add(numberWide);
                                }
                            }
                        }
                    }

                    this.Add(wstc);
                }
            }
        }
    }

    /// <summary>
    /// QuickCodeTestCase represents the testing criteria for a given quickcode.  It currently consists of only the quickcode.
    /// </summary>
    public class QuickCodeTestCase
    {
        private string _quickCode = string.Empty;

        /// <summary>
        /// Gets the or sets the quickcode for this test case
        /// </summary>
        public string QuickCode
        {
            get
            {
                return this._quickCode;
            }
            set
            {
                this._quickCode = value;
            }
        }
    }

    /// <summary>
    /// QuickCodeTestCaseList is the collection of quickcode test cases.
    /// </summary>
    public class QuickCodeTestCaseList : List<QuickCodeTestCase>
    {

        /// <summary>
        /// Finds the the test case corresponding to the given quickcode
        /// </summary>
        public QuickCodeTestCase FindByQuickCode(string quickCode)
        {
            foreach (QuickCodeTestCase qctc in this)
            {
                // Comparison is ordinal and case-sensitive; null matches an entry whose code was
                // set to null.
                if (qctc.QuickCode == quickCode)
                {
                    return qctc;
                }
            }
            return null;
        }

        /// <summary>
        /// Gets the serialization of the QuickCodeTestCaseList
        /// </summary>
        /// <returns></returns>
        public string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter xw = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            xw.WriteStartElement("QuickCodeTestCaseList");

            foreach (QuickCodeTestCase qctc in this)
            {
                xw.WriteStartElement("QuickCodeTestCase");
                // A null QuickCode writes no attribute, which loads back as an empty string rather
                // than null.
                xw.WriteAttributeString("QuickCode", qctc.QuickCode);
                xw.WriteEndElement();
            }
            xw.WriteEndElement();
            xw.Flush();
            xw.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Loads the serialization of the QuickCodeTestCaseList from  the given xmlnode
        /// </summary>
        public void LoadSerialization(XmlNode node)
        {
            // Any other node name is silently ignored and leaves the list unchanged.
            if (node.Name == "QuickCodeTestCaseList")
            {
                XmlAttribute attr = null;
                foreach (XmlNode tcNode in node.ChildNodes)
                {
                    QuickCodeTestCase qctc = new QuickCodeTestCase();
                    // An entry without the attribute is still added, with an empty quick code.
                    attr = tcNode.Attributes["QuickCode"];
                    if (attr != null)
                    {
                        qctc.QuickCode = attr.Value;
                    }
                    this.Add(qctc);
                }
            }
        }
    }
    public static class UnitTestStatic
    {
        /// <summary>
        /// Keeps only the Current_Leadtime, Standard_Materials and Weatherproof rules, changing the
        /// given list in place.
        /// </summary>
        public static void RemoveNonStandardConformanceRules(PKConformanceRules.PKConformanceRuleList rules)
        {
            // Walking backwards means RemoveAt does not shift entries that are still to be
            // checked.
            for (int ruleIndex = rules.Count - 1; ruleIndex >= 0; ruleIndex--)
            {
                // Reads ID.Value, so a rule with no ID throws InvalidOperationException.
                int ruleID = rules[ruleIndex].ID.Value;
                if (ruleID != (int)PKConformanceRules.PKConformanceRuleType.Current_Leadtime
                    && ruleID != (int)PKConformanceRules.PKConformanceRuleType.Standard_Materials
                    && ruleID != (int)PKConformanceRules.PKConformanceRuleType.Weatherproof)
                { //if is not one of the system default types, then remove it.
                    rules.RemoveAt(ruleIndex);
                }
            }
        }
    }
}
