/*
 * Builds and saves the XML for either preferences or global changes, one string per culture LCID,
 * from question, answer and grille data read through the app object's data access. Construction
 * fills an LCID-to-XML map whose -1 entry holds the untranslated base XML and whose other entries
 * come from the configured translator cultures; the working and original XElement trees are parsed
 * from one of these entries. The GenerateXml overloads narrow the work to a culture and a brand,
 * pick or create a Group element, rebuild its Headers and write the result back into the map. Save
 * then merges the text into the working tree when brand filtering applies and persists it per
 * LCID, using the brand that the last GenerateXml call stored.
 */
using TormeVex;
using TormeVex.Brands;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using System.Windows.Forms;
using TormeVex.Languages;
using System.Data;
using System.Text;
using System.Data.SqlClient;
using System.Xml;
using System.Globalization;

namespace WeltaRiaEditor.EditorClassLibrary
{
    /// <summary>
    /// One instance serves a single mode, fixed at construction: preferences when the Preferences
    /// flag is true, global changes otherwise.
    /// </summary>
    public class GenerateGlobalPreferences
    {
        /// <summary>
        /// Maps culture LCID to generated XML text. Key -1 is always added by SetupGenerator and
        /// holds the untranslated base XML; other keys hold translated XML, or an empty string when
        /// the culture has none yet.
        /// </summary>
        Dictionary<int, string> m_dctXml;
        /// <summary>
        /// Set before SetupGenerator in the constructors that load XML themselves, because those
        /// loaders read data access through it.
        /// </summary>
        EditorAppObject m_oAO = null;
        /// <summary>
        /// Chooses preferences (true) or global changes (false) for every data query, empty root
        /// name, backend attribute and save target.
        /// </summary>
        private bool m_bPreferences;
        /// <summary>
        /// Working tree that generation edits and Save merges into; LoadNewXML and
        /// SetOverallXmlNode make it a deep copy of the original.
        /// </summary>
        private XElement m_oOverallXMLNode;
        /// <summary>
        /// Tree as loaded; ResetXml returns it in whole-tree mode, and GetCurrentBrandGroup finds
        /// nothing while it is null.
        /// </summary>
        private XElement m_oOverallOriginalXMLNode;
        /// <summary>
        /// Together with Config.EnableBrandFiltering decides the mode: when this is true or
        /// filtering is off, map entries and saves carry the whole tree; otherwise they carry only
        /// the brand's Group.
        /// </summary>
        private bool m_bAllBrandsAllowed = false;
        /// <summary>
        /// -1 selects the untranslated base entry; SetupGenerator may switch it to the configured
        /// default culture.
        /// </summary>
        private int m_iCurrentSelectedLCID;
        /// <summary>
        /// When true, the rule-question warning during generation is returned through the error
        /// text while generation goes on; when false the warning stops generation.
        /// </summary>
        private bool m_bSupressErrors;

        /// <summary>
        /// Brand used by the last GenerateXml call, seeded from the app's current brand; Save reads
        /// its NonHotFixBrandID to find the Group to merge, so generate and save must use the same
        /// brand in that order.
        /// </summary>
        TormeVex.Brands.Brand m_oSelectedBrand;

        public Dictionary<int, string> XMLByLcid
        {
            get { return m_dctXml; }
            set { m_dctXml = value; }
        }

        public XElement OverallOriginalXmlNode
        {
            get { return m_oOverallOriginalXMLNode; }
            set { m_oOverallOriginalXMLNode = value; }
        }

        public XElement OverallXmlNode
        {
            get { return m_oOverallXMLNode; }
            set { m_oOverallXMLNode = value; }
        }

        public int CurrentSelectedLCID
        {
            set { m_iCurrentSelectedLCID = value; }
            get { return m_iCurrentSelectedLCID; }
        }

        /// <summary>
        /// Write-only; changes how later generation calls treat the rule-question warning.
        /// </summary>
        public bool SupressErrors
        {
            set { m_bSupressErrors = value; }
        }

        #region Constructors
        /// <summary>
        /// Reads the stored preferences or global changes XML, parses it into both trees, then uses
        /// that text as the base entry.
        /// </summary>
        public GenerateGlobalPreferences(EditorAppObject AppObject, bool SupressErrors, bool Preferences)
        {
            // Needed here because LoadIntialPrefenceXml and LoadInitialGlobalXml run before
            // SetupGenerator and reach data access through m_oAO.
            m_oAO = AppObject;

            if (Preferences)
            {
                SetupGenerator(AppObject, SupressErrors, Preferences, LoadIntialPrefenceXml());
            }
            else
            {
                SetupGenerator(AppObject, SupressErrors, Preferences, LoadInitialGlobalXml());
            }
        }

        /// <summary>
        /// Uses the caller's XML as the base entry without parsing it, so both trees stay null
        /// until SetOriginalOverallXmlNode or LoadNewXML is called.
        /// </summary>
        public GenerateGlobalPreferences(EditorAppObject AppObject, bool SupressErrors, bool Preferences, string sXml)
        {
            SetupGenerator(AppObject, SupressErrors, Preferences, sXml);
        }

        /// <summary>
        /// Same loading as the first constructor, with a flag that can allow all brands and so
        /// switch off per-brand Group handling.
        /// </summary>
        public GenerateGlobalPreferences(EditorAppObject AppObject,
            bool SupressErrors,
            bool Preferences,
            bool allBrandsAllowed)
        {
            m_oAO = AppObject;

            m_bAllBrandsAllowed = allBrandsAllowed;
            if (Preferences)
            {
                SetupGenerator(AppObject, SupressErrors, Preferences, LoadIntialPrefenceXml());
            }
            else
            {
                SetupGenerator(AppObject, SupressErrors, Preferences, LoadInitialGlobalXml());
            }
        }

        /// <summary>
        /// String form with the all-brands flag; like the other string constructor it leaves both
        /// trees unparsed.
        /// </summary>
        public GenerateGlobalPreferences(EditorAppObject AppObject,
            bool SupressErrors,
            bool Preferences,
            string sXml,
            bool allBrandsAllowed)
        {
            m_bAllBrandsAllowed = allBrandsAllowed;
            SetupGenerator(AppObject, SupressErrors, Preferences, sXml);
        }
        #endregion Constructors

        #region  Public Methods
        /// <summary>
        /// Returns the XML to show for the current state: the whole original tree, the current
        /// LCID's map entry, or the brand's Group from the working tree. Both tree paths clear
        /// Format, so formatting applies only to the map entry or to an empty result.
        /// </summary>
        public string ResetXml(int BrandID, bool Format)
        {
            string sFormattedXml = "";
            string sXml = "";
            string sFinalXml = "";
            // Whole-tree mode. Example: filtering off and no tree parsed yet returns
            // m_dctXml[m_iCurrentSelectedLCID], formatted when Format is true.
            if (m_bAllBrandsAllowed || !m_oAO.Config.EnableBrandFiltering)
            {
                if (m_oOverallOriginalXMLNode != null)
                {
                    sXml = m_oOverallOriginalXMLNode.ToString();
                    Format = false;
                }
                else
                {
                    // The selected LCID must be a key in the map, otherwise the dictionary indexer
                    // throws KeyNotFoundException.
                    sXml = m_dctXml[m_iCurrentSelectedLCID];
                }

            }
            else
            {
                // Per-brand mode: when no Group carries this brand ID, sXml stays empty and
                // reaches formatting only if Format is true.
                XElement currentGrp = GetCurrentBrandGroup(BrandID);
                if (currentGrp != null)
                {
                    sXml = currentGrp.ToString();
                    Format = false;
                }
            }

            if (Format == true)
            {
                // Falls back to the unformatted text when XMLHelper.Format reports failure.
                sFinalXml = (XMLHelper.Format(sXml, out sFormattedXml)) ? sFormattedXml : sXml;
            }
            else
            {
                sFinalXml = sXml;
            }

            return sFinalXml;
        }

        /// <summary>
        /// Generates every LCID for every selected brand and collects one message per failure, so
        /// an empty list means nothing failed. The out Error is always left empty.
        /// </summary>
        public List<string> GenerateXml(BrandList SelectedBrands, out string Error, bool SaveXml)
        {
            List<string> errorList = new List<string>();
            Error = "";

            // Snapshot of the keys, so the loop does not enumerate m_dctXml while generation
            // writes m_dctXml[lcid].
            int[] culturesToGenerate = new int[m_dctXml.Count];
            int i = 0;
            foreach (int lcid in m_dctXml.Keys)
            {
                culturesToGenerate[i] = lcid;
                i++;
            }

            foreach (int lcidToUse in culturesToGenerate)
            {
                foreach (TormeVex.Brands.Brand brand in SelectedBrands)
                {
                    string error = "";
                    // Each call also sets m_oSelectedBrand, which the Save below uses to find the
                    // Group.
                    if (!GenerateXml(lcidToUse, brand, out error))
                    {
                        string errorMessage = "";
                        if (m_bPreferences)
                        {
                            errorMessage = string.Format("Preferences failed to generate for Brand: {0} and Culture ID: {1}", brand.DisplayName, lcidToUse);
                        }
                        else
                        {
                            errorMessage = string.Format("Global Changes xml failed to generate for Brand: {0} and Culture ID {1}", brand.DisplayName, lcidToUse);
                        }
                        // The prefix names brand and culture; the inner error text is appended
                        // directly after it.
                        errorList.Add(errorMessage + error);
                    }
                    // This step does not depend on the generation result above; it saves whatever
                    // map entry exists for this LCID.
                    if (SaveXml)
                    {
                        if (!Save(m_dctXml[lcidToUse], lcidToUse, out error))
                        {
                            errorList.Add(error);
                        }
                    }
                }

            }
            return errorList;
        }
        /// <summary>
        /// Generates every LCID for one brand and saves each successful one when SaveXml is set;
        /// returns false if any generation or save fails, with save messages joined to Error by new
        /// lines.
        /// </summary>
        public bool GenerateXml(TormeVex.Brands.Brand SelectedBrand, out string Error, bool SaveXml)
        {
            string sValidationMessage = string.Empty;
            bool generateSuccessful = true;
            Error = string.Empty;

            // Snapshot of the LCID keys, taken before generation writes into the map.
            int[] datesToGenerate = new int[m_dctXml.Count];
            int i = 0;
            foreach (int lcid in m_dctXml.Keys)
            {
                datesToGenerate[i] = lcid;
                i++;
            }

            foreach (int lcidToUse in datesToGenerate)
            {
                // Error receives this LCID's generation message.
                if (GenerateXml(lcidToUse, SelectedBrand, out Error))
                {
                    if (SaveXml == true)
                    {
                        if (!Save(m_dctXml[lcidToUse], lcidToUse, out sValidationMessage))
                        {
                            // Separates a generation message from the save message that follows
                            // it.
                            if (!string.IsNullOrEmpty(Error))
                            {
                                Error += Environment.NewLine;
                            }
                            Error += sValidationMessage;
                            generateSuccessful = false;
                        }
                    }
                }
                else
                {
                    generateSuccessful = false;
                }
            }
            return generateSuccessful;
        }

        /// <summary>
        /// Uses the brand kept from the last call or from construction.
        /// </summary>
        public bool GenerateXml(int lcid, out string error)
        {
            return GenerateXml(lcid, m_oSelectedBrand, out error);
        }

        /// <summary>
        /// Takes the nomenclature path only for a non-null brand that defines nomenclature; a null
        /// brand takes the normal path.
        /// </summary>
        public bool GenerateXml(int lcid, Brand SelectedBrand, out string error)
        {
            // 0 stands for no brand and is also the brandid written into a new Group in that case.
            int brandID = (SelectedBrand == null) ? 0 : SelectedBrand.NonHotFixBrandID;
            bool isSuccessful = true;
            error = "";
            m_oSelectedBrand = SelectedBrand; //if the lcids are seperate the brand will not trigger the cultures sent to save and different brands

            /*
             * if this is a nomenclature brand add the nomenclatures as the 
             * brand groups and use the nomenclature name as the header name
             * that will be used for the nomenclature
             */
            if ((SelectedBrand != null && !SelectedBrand.DefinesNomenclature) || SelectedBrand == null)
            {
                isSuccessful = GenerateNormalBrandXml(lcid, brandID, out error);
            }
            else
            {
                isSuccessful = GenerateNomenclatureXml(lcid, brandID, out error);
            }
            return isSuccessful;
        }

        /// <summary>
        /// Switches both trees to the map entry for newLCID. Returns false, leaving the trees
        /// unchanged, when the LCID is not a key; returns true whenever the key exists, even for
        /// invalid XML, in which case ErrorMessage is set and the trees are unchanged.
        /// m_bPreferences decides the name of an empty root.
        /// </summary>
        public bool LoadNewXML(bool isPreference, int newLCID, out string ErrorMessage)
        {
            bool success = false;
            string xml = null;
            ErrorMessage = "";

            if (m_dctXml.ContainsKey(newLCID))
            {
                success = true;
                xml = m_dctXml[newLCID];
                if (!string.IsNullOrEmpty(xml))
                {
                    bool isValidXML = true;
                    // Reading the whole string with XmlReader first turns malformed XML into a
                    // message instead of an exception from XElement.Parse.
                    try
                    {
                        XmlReaderSettings validationSettings = new XmlReaderSettings();

                        System.IO.StringReader sReader = new System.IO.StringReader(xml);
                        XmlReader xReader = XmlReader.Create(sReader, validationSettings);
                        while (xReader.Read()) ;
                    }
                    catch (XmlException ex)
                    {
                        ErrorMessage = "An invalid translated XML was retrieved from the database." + Environment.NewLine + ex.Message;
                        isValidXML = false;
                    }
                    if (isValidXML)
                    {
                        m_oOverallOriginalXMLNode = XElement.Parse(xml);
                        // The working tree is a deep copy, so generation edits leave the original
                        // unchanged.
                        m_oOverallXMLNode = new XElement(m_oOverallOriginalXMLNode);
                    }

                }
                else
                {
                    // An empty entry means no XML exists yet for this culture, so a root with an
                    // empty Groups element is built; in preferences mode that is
                    // <Preferences><Groups /></Preferences>.
                    string prefOrGlobal = (m_bPreferences) ? "Preferences" : "GlobalChange";
                    m_oOverallOriginalXMLNode = new XElement(prefOrGlobal,
                        new XElement("Groups"));
                    m_oOverallXMLNode = new XElement(m_oOverallOriginalXMLNode);
                }
            }

            return success;
        }

        /// <summary>
        /// Numeric text is treated as an LCID and anything else as a culture name; for example
        /// "1033" takes the LCID path and "en-US" the name path. A numeric string that fails is not
        /// retried as a name, and any exception from CultureInfo.GetCultureInfo becomes a warning
        /// with false returned.
        /// </summary>
        public bool TryGetCultureInfo(string culture, out CultureInfo foundCulture, out string ErrorMessage)
        {
            bool cultureFound = false;
            foundCulture = null;
            int lcid = -1;
            ErrorMessage = "";
            if (int.TryParse(culture, out lcid))
            {
                //first try the lcid for a match
                try
                {
                    foundCulture = CultureInfo.GetCultureInfo(lcid);
                    cultureFound = true;
                }
                catch
                {
                    ErrorMessage = string.Format("Warning: {0} is not a valid culture LCID. That language will not be imported.", lcid);
                }
            }
            else
            {
                //if the lcid is not a valid culture then look by name for a match
                try
                {
                    foundCulture = CultureInfo.GetCultureInfo(culture);
                    cultureFound = true;
                }
                catch
                {
                    ErrorMessage = string.Format("Warning: {0} is not a valid culture name. That language will not be imported.", culture);
                }
            }
            return cultureFound;
        }

        /// <summary>
        /// Saves to the currently selected LCID, so that selection must be set before calling.
        /// </summary>
        public bool Save(string ToSaveXml, out string Error)
        {
            return Save(ToSaveXml, m_iCurrentSelectedLCID, out Error);
        }

        /// <summary>
        /// Saves the XML for the culture lcid. Empty input skips formatting. When formatting
        /// fails, nothing is saved and the method still returns true with no error.
        /// </summary>
        public bool Save(string ToSaveXml, int lcid, out string Error)
        {
            bool bRet = true;
            string sFormattedXML = ToSaveXml;
            Error = string.Empty;

            // Continues when the input is empty or formatting succeeds; sFormattedXML then holds
            // the formatted text or the empty input.
            if (string.IsNullOrEmpty(sFormattedXML) || (XMLHelper.Format(ToSaveXml, out sFormattedXML)))
            {

                // Per-brand mode: the incoming text is one Group, which is merged into the working
                // tree, and the whole tree is saved instead.
                if (m_oAO.Config.EnableBrandFiltering && !m_bAllBrandsAllowed)
                {
                    int brandID = (m_oSelectedBrand == null) ? 0 : m_oSelectedBrand.NonHotFixBrandID;
                    XElement LangXMLNode = null;
                    if (!string.IsNullOrEmpty(sFormattedXML))
                    {
                        LangXMLNode = XElement.Parse(sFormattedXML);
                    }
                    // Looked up with the brand from the last GenerateXml call.
                    XElement currentGrp = GetCurrentBrandGroup(brandID);
                    if (currentGrp != null)
                    {
                        // An existing Group is replaced by the new text, or removed when the input
                        // was empty.
                        if (LangXMLNode != null)
                        {
                            currentGrp.ReplaceWith(LangXMLNode);
                        }
                        else
                        {
                            currentGrp.Remove();
                        }
                    }
                    else
                    {
                        if (LangXMLNode != null)
                        {
                            // Root names compare case-insensitively: under a preferences or
                            // globalchange root the Group goes under Groups and is not added when
                            // that root has no Groups; under any other root it is appended to the
                            // root itself.
                            if (m_oOverallXMLNode.Name.LocalName.ToLower() == (m_bPreferences ? "preferences" : "globalchange"))
                            {
                                if (m_oOverallXMLNode.Element("Groups") != null)
                                {
                                    m_oOverallXMLNode.Element("Groups").Add(LangXMLNode);
                                }
                            }
                            else
                            {
                                m_oOverallXMLNode.Add(LangXMLNode);
                            }
                        }
                    }

                    // The saved text is the whole working tree, not the single Group.
                    sFormattedXML = m_oOverallXMLNode.ToString();
                }

                // Persists to the preferences or global changes store for this LCID; a false
                // result from data access becomes the error message.
                if (m_bPreferences == true)
                {
                    if (m_oAO.DataAccess.UpdatePreferences(sFormattedXML, lcid))
                    {
                        bRet = true;
                    }
                    else
                    {
                        bRet = false;
                        Error = "The XML was unable to be updated.";
                    }
                }
                else
                {
                    if (m_oAO.DataAccess.UpdateGlobalChanges(sFormattedXML, lcid))
                    {
                        bRet = true;
                    }
                    else
                    {
                        bRet = false;
                        Error = "The XML was unable to be updated.";
                    }

                }
            }
            return bRet;
        }

        /// <summary>
        /// Parses the map entry for the LCID into the original tree and selects that LCID; the
        /// working tree is untouched until SetOverallXmlNode. The LCID must be a key and its text
        /// must parse, or this throws.
        /// </summary>
        public void SetOriginalOverallXmlNode(int iSelectedLCID)
        {
            m_oOverallOriginalXMLNode = XElement.Parse(m_dctXml[iSelectedLCID]);
            m_iCurrentSelectedLCID = iSelectedLCID;
        }

        /// <summary>
        /// Deep copy of the original, so the two trees can diverge from here; call it after
        /// SetOriginalOverallXmlNode.
        /// </summary>
        public void SetOverallXmlNode()
        {
            m_oOverallXMLNode = new XElement(m_oOverallOriginalXMLNode);
        }
        #endregion  Public Methods

        #region Private Methods
        /// <summary>
        /// Finds the Group under Groups whose brandid equals the ID as text; failing that, the root
        /// itself matches when it carries that brandid, as when the loaded XML is one Group.
        /// Returns null while no original tree is loaded, though the search runs against the
        /// working tree.
        /// </summary>
        private XElement GetCurrentBrandGroup(int brandID)
        {
            XElement currentGrp = null;
            if (m_oOverallOriginalXMLNode != null)
            {
                currentGrp = m_oOverallXMLNode.Elements("Groups")
                    .Elements("Group")
                    .Where(el => (string)el.Attribute("brandid") == brandID.ToString())
                    .FirstOrDefault();

                if ((currentGrp == null) && (string)m_oOverallXMLNode.Attribute("brandid") == brandID.ToString())
                {
                    currentGrp = m_oOverallXMLNode;
                }
            }
            return currentGrp;
        }

        /// <summary>
        /// Matches on nomenclatureID only, so the same Group is found whichever brand is being
        /// generated.
        /// </summary>
        private XElement GetCurrentNomenclatureGroup(Nomenclature nomenclatureGroup)
        {
            XElement currentGrp = null;
            if (m_oOverallOriginalXMLNode != null)
            {
                currentGrp = m_oOverallXMLNode.Elements("Groups")
                    .Elements("Group")
                    .Where(el => (string)el.Attribute("nomenclatureID") == nomenclatureGroup.ID.ToString())
                    .FirstOrDefault();
            }
            return currentGrp;
        }

        /// <summary>
        /// Builds the Headers for one Group and records the result in the map for lcid. Without a
        /// nomenclature it reads window, grille and wrapping question data, checks preference
        /// questions that hiding rules also read, and adds translated headers; with one it builds
        /// the nomenclature header. A new Group is appended to the working tree's Groups, while an
        /// existing one is already in the tree and changes in place.
        /// </summary>
        private bool GenerateXml(XElement groupNode, bool needToAddGroup, Nomenclature nomenclatureGroup, int lcid, out string error)
        {
            bool sucess = true;
            XElement headerNodes = new XElement("Headers");
            error = "";
            /*
             * If nomenclatureGroup is null then this will indicate
             * preferences / globals for the backend and not for a nomenclature
             * */
            if (nomenclatureGroup == null)
            {

                // The grille group's order splits the window questions so the grille header lands
                // between the two parts; 0 puts every window question in the first part and makes
                // the second range Int32.MaxValue to Int32.MaxValue.
                int maxValue = m_oAO.DataAccess.GetGrilleQuestionGroupOrder();
                if (maxValue == 0)
                {
                    maxValue = Int32.MaxValue;
                }
                DataTable dataTblWindowQAGCPref = m_oAO.DataAccess.GetWindowQAGCPref(m_bPreferences, int.MinValue, maxValue);
                DataTable dataTblWindowQAGCPref2 = m_oAO.DataAccess.GetWindowQAGCPref(m_bPreferences, maxValue, Int32.MaxValue);
                // Grille and wrapping data are not split.
                DataTable dataTblGrilleAppQAGCPref = m_oAO.DataAccess.GetGrilleAppQAGCPref(m_bPreferences);
                DataTable dataTblWrappingQAGCPref = m_oAO.DataAccess.GetWrappingQAGCPref(m_bPreferences);
                string ruleQuestionsBeingUsed = string.Empty;

                // Only preferences run the hiding-rule check; global changes go straight to
                // building.
                if (m_bPreferences)
                {
                    RuleDefinitionList ruleDefs = m_oAO.DataAccess.GetFullRules(SimpleRuleTypes.PreferenceHidingRule);
                    ruleDefs = ruleDefs.GetFlatList(true);
                    if (ruleDefs.Count > 0)
                    {

                        // Keyed by question name so each source question is checked once,
                        // whichever rule names it first.
                        Dictionary<string, SimpleRuleQuestion> hidRuleQList = new Dictionary<string, SimpleRuleQuestion>();
                        foreach (RuleDefinition def in ruleDefs)
                        {
                            if (def.ConditionInformation.Source != null)
                            {
                                if (!hidRuleQList.ContainsKey(def.ConditionInformation.Source.QuestionName))
                                {
                                    hidRuleQList.Add(def.ConditionInformation.Source.QuestionName, def.ConditionInformation.Source);
                                }
                            }
                            //add in the and rules
                            SimpleRuleList rules = def.ConditionInformation.AndedRules;
                            // Gathers the anded rules, the or rules and the anded rules inside
                            // each or rule into one list whose sources are then collected.
                            rules.AddRange(def.ConditionInformation.OrRules);
                            foreach (SimpleRule orRule in def.ConditionInformation.OrRules)
                            {
                                rules.AddRange(orRule.AndedRules);
                            }
                            foreach (SimpleRule HidRule in rules)
                            {
                                if (HidRule.Source != null)
                                {
                                    if (!hidRuleQList.ContainsKey(HidRule.Source.QuestionName))
                                    {
                                        hidRuleQList.Add(HidRule.Source.QuestionName, HidRule.Source);
                                    }
                                }
                            }
                        }

                        // For each collected question, picks the data of its type and looks for a
                        // row with the same Q_ID, comparing both IDs as strings.
                        foreach (KeyValuePair<string, SimpleRuleQuestion> entrie in hidRuleQList)
                        {
                            DataTable allDataTable = new DataTable();
                            switch (entrie.Value.Type)
                            {
                                case SimpleRuleQuestionTypes.Window:
                                    // Window questions can sit in either split table, so both are
                                    // merged into one empty table.
                                    allDataTable.Merge(dataTblWindowQAGCPref);
                                    allDataTable.Merge(dataTblWindowQAGCPref2);
                                    break;
                                case SimpleRuleQuestionTypes.Wrapping:
                                    allDataTable = dataTblWrappingQAGCPref;
                                    break;
                                case SimpleRuleQuestionTypes.Grille:
                                    allDataTable = dataTblGrilleAppQAGCPref;
                                    break;
                            }

                            // A question type outside the switch leaves an empty table and is
                            // never reported.
                            foreach (DataRow dataRow in allDataTable.Rows)
                            {
                                if (entrie.Value.QuestionID.ToString() == dataRow["Q_ID"].ToString())
                                {
                                    if (ruleQuestionsBeingUsed == string.Empty)
                                    {
                                        // The first match starts the message with a heading; later
                                        // matches append one name per line.
                                        ruleQuestionsBeingUsed = "These questions are used in both preferences and window transform rules:" + Environment.NewLine + Environment.NewLine + entrie.Value.QuestionName;
                                    }
                                    else
                                    {
                                        ruleQuestionsBeingUsed += "\n" + entrie.Value.QuestionName;
                                    }
                                    // One matching row is enough for each question.
                                    break;
                                }
                            }
                        }
                    }
                }
                bool promptUser = true;
                if (ruleQuestionsBeingUsed != string.Empty)
                {
                    // The message ends with a question so a caller can ask the user whether to
                    // generate anyway.
                    ruleQuestionsBeingUsed += Environment.NewLine + Environment.NewLine + "Such questions can cause errors when applying preferences. You should remove these questions from the preferences unless you have verified that they will not cause errors. Remove them by unchecking the Include in Preferences checkbox in the Question Assignment form. Generate the XML anyway?";
                    // With errors suppressed, generation goes on with success still true and the
                    // warning returned in error.
                    if (m_bSupressErrors)
                    {
                        error = ruleQuestionsBeingUsed;
                        promptUser = true;
                    }
                    else
                    {
                        // Otherwise generation stops before any headers are built, and the map is
                        // unchanged.
                        sucess = false;
                        error = ruleQuestionsBeingUsed;
                        promptUser = false;
                        return sucess;
                    }

                }
                if (promptUser)
                {
                    Translator primaryTranslator = null;
                    // -1 is the untranslated base entry, so no translator is loaded and headers
                    // keep their plain names.
                    if (lcid > -1)
                    {
                        // Both connections are open only while the translator is created and its
                        // data loaded.
                        using (SqlConnection pk = m_oAO.GetOpenCPConnection())
                        using (SqlConnection pm = m_oAO.GetOpenBrandPPConnection())
                        {
                            primaryTranslator = new Translator(pm, true, CultureInfo.GetCultureInfo(lcid), pk);
                            primaryTranslator.LoadAllTranslationData(PKDataMethods.GlobalChangesPreferences, null);
                        }
                    }

                    // The call order fixes the header order: first window part, grilles, second
                    // window part, then wrapping.
                    BuildWindowWrappingPrefGC(dataTblWindowQAGCPref, headerNodes, primaryTranslator, TranslationTables.GlobUIWindowGroups);
                    BuildGrillePrefGC(dataTblGrilleAppQAGCPref, headerNodes, primaryTranslator);
                    BuildWindowWrappingPrefGC(dataTblWindowQAGCPref2, headerNodes, primaryTranslator, TranslationTables.GlobUIWindowGroups);
                    BuildWindowWrappingPrefGC(dataTblWrappingQAGCPref, headerNodes, primaryTranslator, TranslationTables.GlobUIWrappingQuestionGroups);
                }
            }
            else
            {

                BuildNomenclatureGC(nomenclatureGroup, headerNodes);
            }

            // Headers are added before the Groups check, so on that error a new Group holds them
            // but is not placed in the tree.
            groupNode.Add(headerNodes);

            if (needToAddGroup)
            {
                // Only the first Groups element receives new Groups.
                var overallGroupRoot = (from el in m_oOverallXMLNode.Elements("Groups")
                                        select el).FirstOrDefault();
                if (overallGroupRoot == null)
                {
                    error = "You have invalid xml. The xml needs to be cleared out, saved and regenerated so it is using the groups format.";
                    sucess = false;
                    return sucess;
                }
                overallGroupRoot.Add(groupNode); //this line is what could alter the txt when we want to have one overall preference area
            }

            // Whole-tree mode stores the full working tree; per-brand mode stores only this Group,
            // which Save later merges back.
            if (m_bAllBrandsAllowed || !m_oAO.Config.EnableBrandFiltering)
            {
                m_dctXml[lcid] = m_oOverallXMLNode.ToString();
            }
            else
            {
                m_dctXml[lcid] = groupNode.ToString();
            }

            return sucess;
        }

        /// <summary>
        /// Returns false for a null table, null rows or zero rows; used before each table is read.
        /// </summary>
        private bool DataTableHasRows(DataTable tableToCheck)
        {
            return ((tableToCheck != null) && (tableToCheck.Rows != null) && (tableToCheck.Rows.Count > 0));
        }

        /// <summary>
        /// Builds one header for a nomenclature's window set: its name is the question group of the
        /// first question, each question lists its answers, and a last single-select question lists
        /// the nomenclature's brands. With no questions an empty Header is still added.
        /// </summary>
        private void BuildNomenclatureGC(Nomenclature nomenclatureGroup, XElement headersNode)
        {
            FullQuestionList fullQuestionList = m_oAO.DataAccess.LoadAllWindowsetWindowQuestions(nomenclatureGroup.WindowSetID, true);
            XElement questionNode = new XElement("Header");
            if (fullQuestionList != null && fullQuestionList.Count > 0)
            {
                Guid questionId = fullQuestionList[0].QuestionID;
                string questionGroupName = m_oAO.DataAccess.GetQuestionGroupNameForWindowQuestion(questionId);
                questionNode.Add(new XElement("Name", questionGroupName));

                XElement questionsNode = new XElement("Questions");
                foreach (FullQuestion question in fullQuestionList)
                {
                    //create the question node
                    XElement node = new XElement("Question");
                    node.Add(new XElement("Name", question.DisplayName)); ;
                    // The integer value of the question type is stored, not its name.
                    node.Add(new XElement("QuestionType", Convert.ToInt32(question.QuestionType).ToString()));

                    //add in the answers
                    XElement answerNode = new XElement("Answers");
                    foreach (FullAnswer answer in question.Answers)
                    {
                        XElement oAnswer = new XElement("Answer");
                        oAnswer.Add(new XElement("Name", answer.DisplayName));
                        oAnswer.Add(new XElement("Value", answer.FloatValue.ToString()));
                        answerNode.Add(oAnswer);
                    }
                    node.Add(answerNode);

                    //add the visible node
                    node.Add(new XElement("Visible", "True"));
                    questionsNode.Add(node);
                }

                //create the nomenclature name question
                XElement nomenclatureNode = new XElement("Question");
                // The configured name, together with IsNomenclatureBrandQuestion below, marks this
                // as the brand question.
                nomenclatureNode.Add(new XElement("Name", m_oAO.Config.NomenclatureBrandQuestionName));
                nomenclatureNode.Add(new XElement("QuestionType", Convert.ToInt32(QuestionTypes.SingleSelect).ToString()));

                //add in the answers
                List<KeyValuePair<string, int>> brandList = m_oAO.DataAccess.GetBrandsForNomenclature(nomenclatureGroup.BackendName, m_oAO.Brands);
                if (brandList != null && brandList.Count > 0)
                {
                    XElement answerNode = new XElement("Answers");
                    foreach (KeyValuePair<string, int> answer in brandList)
                    {
                        XElement oAnswer = new XElement("Answer");
                        oAnswer.Add(new XElement("Name", answer.Key));
                        oAnswer.Add(new XElement("Value", answer.Value.ToString()));
                        answerNode.Add(oAnswer);
                    }
                    nomenclatureNode.Add(answerNode);
                }

                //add the visible node
                nomenclatureNode.Add(new XElement("Visible", "True"));
                nomenclatureNode.Add(new XElement("IsNomenclatureBrandQuestion", "True"));
                questionsNode.Add(nomenclatureNode);

                questionNode.Add(questionsNode);
            }
            headersNode.Add(questionNode);
        }

        /// <summary>
        /// Makes one header per distinct pair of group display name and group ID, translating the
        /// name when a translator is given and keeping the plain name in UntranslatedName. Each
        /// header's questions are the rows whose group display name matches.
        /// </summary>
        private void BuildWindowWrappingPrefGC(DataTable questionData, XElement headersNode, Translator translator
                    , TranslationTables translationTable)
        {
            if (DataTableHasRows(questionData))
            {
                string[] columnArray = new string[] { "QG_DisplayName", "QG_ID" };
                // ToTable with distinct set keeps one row per name and ID pair.
                DataTable distinctTable = questionData.DefaultView.ToTable(true, columnArray);
                if (DataTableHasRows(distinctTable))
                {
                    foreach (DataRow dataRow in distinctTable.Rows)
                    {
                        XElement header = new XElement("Header");
                        string qgDisplayName = dataRow["QG_DisplayName"].ToString();
                        if (translator != null)
                        {
                            string translatedDisplayName = translator.Translate(qgDisplayName, translationTable,
                                dataRow["QG_ID"].ToString(), Translator.GetTranslationColumnsForTable(translationTable)[0]);
                            header.Add(new XElement("Name", translatedDisplayName));
                            header.Add(new XElement("UntranslatedName", qgDisplayName));
                        }
                        else
                        {
                            header.Add(new XElement("Name", qgDisplayName));
                        }

                        // Apostrophes are doubled for the filter expression, so Door's becomes
                        // 'Door''s'. The filter is set on questionData's shared DefaultView and
                        // stays in place after the loop.
                        DataView view = questionData.DefaultView; view.RowFilter = "QG_DisplayName = '" + qgDisplayName.Replace("'", "''") + "'";
                        DataTable questionFilteredData = view.ToTable();
                        XElement questionsNode = new XElement("Questions");
                        BuildQuestionsPrefGC(questionFilteredData, questionsNode, translator, TranslationTables.GlobUIWrappingQuestions);
                        header.Add(questionsNode);

                        headersNode.Add(header);
                    }
                }
            }
        }

        /// <summary>
        /// Builds a single header for all grilles: a Grille Type question, a Grille Pattern
        /// question, then each grille application question from questionData.
        /// </summary>
        private void BuildGrillePrefGC(DataTable questionData, XElement headersNode, Translator translator)
        {
            if (DataTableHasRows(questionData))
            {
                XElement header = new XElement("Header");
                string GrilleGQID_GGT = "";
                string GrilleTypeGQID_GGT = "";
                string GrillePatternGQID_GGT = "";

                //Custom Grilles Language Translation
                GrilleQuestionGroup question_group = m_oAO.DataAccess.GetGrilleQuestionGroup();

                string sGrillesDisplayName = "";

                // The question group's name is used when one exists, else the literal Grilles.
                if (question_group != null)
                {
                    sGrillesDisplayName = question_group.Name;
                }
                else
                {
                    // put grille group name in globString
                    sGrillesDisplayName = "Grilles";
                }

                if (translator != null)
                {
                    // The group question IDs are read only when translating; without a translator
                    // they stay empty, and the grille helpers ignore them in that case.
                    m_oAO.DataAccess.GetGroupQuestionIDs(out GrilleTypeGQID_GGT, out GrillePatternGQID_GGT, out GrilleGQID_GGT);
                    // Without a pattern group ID the plain name is used, and UntranslatedName is
                    // still added below.
                    if (!string.IsNullOrEmpty(GrillePatternGQID_GGT))
                    {
                        string translatedName = translator.Translate(sGrillesDisplayName, TranslationTables.GrilleGroupTranslations, GrillePatternGQID_GGT, "DisplayName");
                        // Grilles has no displayname in app anymore. use globstring instead
                        header.Add(new XElement("Name", translatedName));
                    }
                    else
                    {
                        // Grilles has no displayname in app anymore. use globstring instead
                        header.Add(new XElement("Name", sGrillesDisplayName));
                    }

                    header.Add(new XElement("UntranslatedName", sGrillesDisplayName));
                }
                else
                {
                    // Grilles has no displayname in app anymore. use globstring instead
                    header.Add(new XElement("Name", sGrillesDisplayName));
                }

                XElement questionsNode = new XElement("Questions");

                //GrilleApp
                DataTable dtGrilleApp = m_oAO.DataAccess.GetGrilleAppGCPref(m_bPreferences);
                // Skipped when there are no grille application rows.
                if ((dtGrilleApp != null) && (dtGrilleApp.Rows != null) && (dtGrilleApp.Rows.Count > 0))
                {
                    AddGrilleApp(dtGrilleApp, questionsNode, translator, GrilleTypeGQID_GGT);
                }

                //Grille Pattern
                DataTable dtGrillePattern = m_oAO.DataAccess.GetGrillePatternGCPref(m_bPreferences);
                if ((dtGrillePattern != null) && (dtGrillePattern.Rows != null) && (dtGrillePattern.Rows.Count > 0))
                {
                    AddGrillePattern(dtGrillePattern, questionsNode, translator, GrillePatternGQID_GGT);
                }

                // Grille questions translate through the grille application tables.
                BuildQuestionsPrefGC(questionData, questionsNode, translator, TranslationTables.GlobUIGrilleApplications);
                header.Add(questionsNode);

                headersNode.Add(header);
            }
        }

        /// <summary>
        /// Adds one Question per distinct name, type and ID, with translated and untranslated names
        /// when translating. Numeric and Text questions get no Answers; other types get answers
        /// whose translation table matches the question table.
        /// </summary>
        private void BuildQuestionsPrefGC(DataTable questionData, XElement questionsNode, Translator translator,
                    TranslationTables QuestionTable = TranslationTables.GlobUIWindowsetWindowQuestions)
        {
            if (DataTableHasRows(questionData))
            {
                string[] columnArray = new string[] { "Q_DisplayName", "Q_Type", "Q_ID" };
                DataTable distinctTable = questionData.DefaultView.ToTable(true, columnArray);
                if (DataTableHasRows(distinctTable))
                {
                    foreach (DataRow dataRow in distinctTable.Rows)
                    {
                        XElement question = new XElement("Question");
                        string qDisplayName = dataRow["Q_DisplayName"].ToString();
                        // Q_Type must convert to an integer, or Convert.ToInt32 throws.
                        QuestionTypes qType = (QuestionTypes)Convert.ToInt32(dataRow["Q_Type"]);
                        if (translator != null)
                        {
                            question.Add(new XElement("Name", translator.Translate(qDisplayName, QuestionTable,
                                dataRow["Q_ID"].ToString(), Translator.GetTranslationColumnsForTable(QuestionTable)[0])));
                            question.Add(new XElement("UntranslatedName", qDisplayName));
                        }
                        else
                        {
                            question.Add(new XElement("Name", qDisplayName));
                        }

                        // The raw Q_Type text is written, the same value that was cast above.
                        question.Add(new XElement("QuestionType", dataRow["Q_Type"].ToString()));
                        if ((qType != QuestionTypes.Numeric) && (qType != QuestionTypes.Text))
                        {
                            if (QuestionTable == TranslationTables.GlobUIGrilleApplications)
                            {
                                BuildAnswersPrefGC(qDisplayName, questionData, question, translator, TranslationTables.GlobUIGrilleApplicationAnswers);
                            }
                            else if (QuestionTable == TranslationTables.GlobUIWrappingQuestions)
                            {
                                BuildAnswersPrefGC(qDisplayName, questionData, question, translator, TranslationTables.GlobUIWrappingQuestionAnswers);
                            }
                            else
                            {
                                // Any other question table uses the default window question answer
                                // table.
                                BuildAnswersPrefGC(qDisplayName, questionData, question, translator);
                            }
                        }

                        question.Add(new XElement("Visible", "True"));
                        questionsNode.Add(question);
                    }
                }
            }
        }

        /// <summary>
        /// Adds an Answers element with one Answer per row whose Q_DisplayName equals the question
        /// name; rows are matched by name, not ID, and no match means no Answers element.
        /// </summary>
        private void BuildAnswersPrefGC(string questionName, DataTable questionData, XElement questionNode, Translator translator,
                    TranslationTables AnswerTable = TranslationTables.GlobUIWindowsetWindowQuestionAnswers)
        {
            if (DataTableHasRows(questionData))
            {
                // Example: a question named Bay's End gives the expression Q_DisplayName = 'Bay''s
                // End'.
                string rowSelectCriteria = "Q_DisplayName = '" + MakeDataTableSelectSafe(questionName) + "'";
                DataRow[] dataRow = questionData.Select(rowSelectCriteria);
                if (dataRow != null && dataRow.Length > 0)
                {
                    XElement answersNode = new XElement("Answers");
                    foreach (DataRow row in dataRow)
                    {
                        XElement answernode = new XElement("Answer");
                        if (translator != null)
                        {
                            answernode.Add(new XElement("Name", translator.Translate(row["A_DisplayName"].ToString(), AnswerTable,
                                row["A_ID"].ToString(), Translator.GetTranslationColumnsForTable(AnswerTable)[0])));
                            answernode.Add(new XElement("UntranslatedName", row["A_DisplayName"].ToString()));
                        }
                        else
                        {
                            answernode.Add(new XElement("Name", row["A_DisplayName"].ToString()));
                        }
                        // A null A_Value is written as 0.
                        answernode.Add(new XElement("Value", (row["A_Value"] == DBNull.Value) ? "0" : row["A_Value"].ToString()));
                        answersNode.Add(answernode);
                    }
                    questionNode.Add(answersNode);
                }
            }
        }

        /// <summary>
        /// Adds a Grille Pattern question whose answers are the pattern rows; the caller checks for
        /// rows, this method does not.
        /// </summary>
        private void AddGrillePattern(DataTable grillePatternPref, XElement questionsNode, Translator translator, string GrillePatternGQID)
        {
            string displayName = string.Empty;
            XElement questionNode = new XElement("Question");

            if (translator != null)
            {
                if (!string.IsNullOrEmpty(GrillePatternGQID))
                {
                    questionNode.Add(new XElement("Name", translator.Translate("Grille Pattern", TranslationTables.GlobUIGrillePatterns, GrillePatternGQID, Translator.GetTranslationColumnsForTable(TranslationTables.GlobUIGrillePatterns)[0])));
                }
                else
                {
                    questionNode.Add(new XElement("Name", "Grille Pattern"));
                }
                questionNode.Add(new XElement("UntranslatedName", "Grille Pattern"));
            }
            else
            {
                questionNode.Add(new XElement("Name", "Grille Pattern"));
            }

            XElement answersNode = new XElement("Answers");
            foreach (DataRow dataRow in grillePatternPref.Rows)
            {
                displayName = dataRow["DisplayName"].ToString();
                XElement answernode = new XElement("Answer");
                if (translator != null)
                {
                    answernode.Add(new XElement("Name", translator.Translate(displayName, TranslationTables.GrillePatternTranslations,
                        dataRow["GP_ID"].ToString(), "DisplayName")));
                    answernode.Add(new XElement("UntranslatedName", displayName));
                }
                else
                {
                    answernode.Add(new XElement("Name", displayName));
                }
                // Value keeps the untranslated display name, so it is the same in every culture.
                answernode.Add(new XElement("Value", displayName));
                answersNode.Add(answernode);
            }
            questionNode.Add(answersNode);

            questionNode.Add(new XElement("Visible", "True"));
            questionsNode.Add(questionNode);
        }

        /// <summary>
        /// Adds a Grille Type question from the grille application rows and does nothing when there
        /// are none; as with patterns, each Value is the untranslated display name.
        /// </summary>
        private void AddGrilleApp(DataTable grilleAppPref, XElement questionsNode, Translator translator, string GrilleTypeGQID)
        {
            string displayName = string.Empty;

            if ((grilleAppPref != null) && (grilleAppPref.Rows != null) && (grilleAppPref.Rows.Count > 0))
            {
                XElement questionNode = new XElement("Question");

                if (translator != null)
                {
                    if (!string.IsNullOrEmpty(GrilleTypeGQID))
                    {
                        questionNode.Add(new XElement("Name", translator.Translate("Grille Type", TranslationTables.GlobUIGrillePatterns, GrilleTypeGQID, Translator.GetTranslationColumnsForTable(TranslationTables.GlobUIGrillePatterns)[0])));
                    }
                    else
                    {
                        questionNode.Add(new XElement("Name", "Grille Type"));
                    }

                    questionNode.Add(new XElement("UntranslatedName", "Grille Type"));
                }
                else
                {
                    questionNode.Add(new XElement("Name", "Grille Type"));
                }

                XElement answersNode = new XElement("Answers");
                foreach (DataRow dataRow in grilleAppPref.Rows)
                {
                    displayName = dataRow["DisplayName"].ToString();
                    XElement answernode = new XElement("Answer");
                    if (translator != null)
                    {
                        answernode.Add(new XElement("Name", translator.Translate(displayName, TranslationTables.GridPatternTranslations,
                            dataRow["GA_ID"].ToString(), "DisplayName")));
                        answernode.Add(new XElement("UntranslatedName", displayName));
                    }
                    else
                    {
                        answernode.Add(new XElement("Name", displayName));
                    }
                    answernode.Add(new XElement("Value", displayName));
                    answersNode.Add(answernode);
                }
                questionNode.Add(answersNode);

                questionNode.Add(new XElement("Visible", "True"));
                questionsNode.Add(questionNode);
            }
        }

        /// <summary>
        /// Doubles each apostrophe for a DataTable.Select expression, so Bay's End becomes Bay''s
        /// End.
        /// </summary>
        private string MakeDataTableSelectSafe(string sqlString)
        {
            StringBuilder sbSqlStatement = new StringBuilder(sqlString);
            sbSqlStatement.Replace("'", "''");     //replaces single apostrophe with two apostrophes.
            return sbSqlStatement.ToString();
        }

        /// <summary>
        /// Reuses the Group for the brand if one exists, clearing its child elements but keeping
        /// its attributes, else creates one with name, brandid, backend and empty security.
        /// Preferences groups get backend ##NONE##, global changes an empty backend.
        /// </summary>
        private bool GenerateNormalBrandXml(int lcid, int BrandId, out string error)
        {
            bool isNew = false;
            XElement groupNode = null;
            string backendName = "";
            string brandName = string.Empty;
            error = string.Empty;

            if (m_bPreferences == true)
            {
                backendName = "##NONE##";
            }

            if (m_oSelectedBrand != null)
            {
                // Without a brand the name attribute is empty.
                brandName = m_oSelectedBrand.DisplayName;
            }
            groupNode = GetCurrentBrandGroup(BrandId);

            if (groupNode == null)
            {
                groupNode = new XElement("Group");
                groupNode.SetAttributeValue("name", brandName);
                groupNode.SetAttributeValue("brandid", BrandId.ToString());
                groupNode.SetAttributeValue("backend", backendName);
                groupNode.SetAttributeValue("security", "");
                isNew = true;
            }
            else
            {
                // Clearing drops the old Headers so the fresh set replaces them.
                groupNode.Elements().Remove();
            }
            return GenerateXml(groupNode, isNew, null, lcid, out error);
        }

        /// <summary>
        /// Generates a Group for each nomenclature whose role is RulesEngine, found by
        /// nomenclatureID; existing groups are cleared and get their name and backend name
        /// refreshed. Returns true without changes when no nomenclature qualifies.
        /// </summary>
        private bool GenerateNomenclatureXml(int lcid, int BrandId, out string error)
        {
            bool isNew = false;
            XElement groupNode = null;
            bool success = true;
            error = string.Empty;

            //get the brands for the nomenclature groups
            List<Nomenclature> nomenclatureList = m_oAO.DataAccess.LoadAllNomenclatures();
            if (nomenclatureList != null && nomenclatureList.Count > 0)
            {
                foreach (Nomenclature nomenclatureGroup in nomenclatureList)
                {
                    if (nomenclatureGroup.Role == NomenclatureRoles.RulesEngine)
                    {
                        isNew = false;
                        groupNode = GetCurrentNomenclatureGroup(nomenclatureGroup);

                        if (groupNode == null)
                        {
                            groupNode = new XElement("Group");
                            groupNode.SetAttributeValue("name", nomenclatureGroup.DisplayName);
                            // Every such Group carries the brand ID, but lookup uses
                            // nomenclatureID.
                            groupNode.SetAttributeValue("brandid", BrandId.ToString());
                            groupNode.SetAttributeValue("backend", "");
                            groupNode.SetAttributeValue("security", "");
                            groupNode.SetAttributeValue("nomenclatureID", nomenclatureGroup.ID.ToString());
                            groupNode.SetAttributeValue("nomenclatureBackendName", nomenclatureGroup.BackendName);
                            isNew = true;
                        }
                        else
                        {
                            groupNode.Elements().Remove();
                            groupNode.SetAttributeValue("name", nomenclatureGroup.DisplayName);
                            groupNode.SetAttributeValue("nomenclatureBackendName", nomenclatureGroup.BackendName);
                        }

                        success = GenerateXml(groupNode, isNew, nomenclatureGroup, lcid, out error);

                    }
                }
            }
            return success;
        }

        /// <summary>
        /// Reads and parses the stored preferences XML, throwing if it does not parse; both tree
        /// properties then point at the same element until SetOverallXmlNode or LoadNewXML makes a
        /// copy.
        /// </summary>
        private string LoadIntialPrefenceXml()
        {
            string sXml = m_oAO.DataAccess.GetPreferencesOrGlobalChangesXml(true);
            this.OverallOriginalXmlNode = System.Xml.Linq.XElement.Parse(sXml);
            this.OverallXmlNode = this.OverallOriginalXmlNode;
            return sXml;
        }

        /// <summary>
        /// Global changes counterpart; here too the two trees are one object afterwards.
        /// </summary>
        private string LoadInitialGlobalXml()
        {
            string sXml = m_oAO.DataAccess.GetPreferencesOrGlobalChangesXml(false);
            this.OverallOriginalXmlNode = System.Xml.Linq.XElement.Parse(sXml);
            this.OverallXmlNode = this.OverallOriginalXmlNode;
            return sXml;
        }

        /// <summary>
        /// Sets mode, error handling and the LCID map. With the translator on and cultures
        /// configured, it selects the default culture if listed, adds one entry per distinct
        /// configured culture, and in every case adds the base XML under -1 last.
        /// </summary>
        private void SetupGenerator(EditorAppObject AppObject, bool SupressErrors, bool Preferences, string sXml)
        {
            m_oAO = AppObject;

            m_bSupressErrors = SupressErrors;
            // Starts on the base entry; only a listed default culture changes it.
            m_iCurrentSelectedLCID = -1;
            m_bPreferences = Preferences;
            string sValidationMessage = "";
            m_dctXml = new Dictionary<int, string>();
            if (m_oAO.Config.EnableTranslator && (m_oAO.Config.TranslatorCultures != null) && (m_oAO.Config.TranslatorCultures.Count > 0))
            {
                //use the default culture and do not translate it
                CultureInfo defaultCulture;
                // An empty or unresolvable default culture leaves the selection at -1.
                if (!string.IsNullOrEmpty(m_oAO.Config.TranslatorDefaultCulture) && TryGetCultureInfo(m_oAO.Config.TranslatorDefaultCulture, out defaultCulture, out sValidationMessage))
                {
                    // The list may name the culture by name or by LCID text, so both forms are
                    // checked.
                    if (m_oAO.Config.TranslatorCultures.Contains(defaultCulture.Name) ||
                            m_oAO.Config.TranslatorCultures.Contains(defaultCulture.LCID.ToString()))
                    {
                        m_iCurrentSelectedLCID = defaultCulture.LCID;
                    }
                }

                //add translated xmls where possible
                foreach (string cultToAdd in m_oAO.Config.TranslatorCultures)
                {
                    CultureInfo culture;
                    //check the value is an int not a cultureName
                    if (TryGetCultureInfo(cultToAdd, out culture, out sValidationMessage))
                    {
                        // Cultures that resolve to the same LCID are added once, the first one
                        // winning.
                        if (!(m_dctXml.ContainsKey(culture.LCID)))
                        {
                            // A culture with stored translations gets that text, and is left out
                            // if it comes back null; one without gets an empty string, which
                            // LoadNewXML turns into an empty root.
                            if (m_oAO.DataAccess.HasTranslatedXML(Preferences, culture.LCID))
                            {
                                string translatedXml = m_oAO.DataAccess.GetTranslatedXML(Preferences, culture.LCID);

                                if (translatedXml != null)
                                {
                                    m_dctXml.Add(culture.LCID, translatedXml);
                                }
                            }
                            else
                            {
                                m_dctXml.Add(culture.LCID, string.Empty);
                            }
                        }
                    }
                }
                m_dctXml.Add(-1, sXml);
            }
            else
            {
                m_dctXml.Add(-1, sXml);
            }

            // Seeds the brand from the app's current brand when there is one; otherwise it stays
            // null, which later generation and Save treat as brand ID 0.
            if (m_oAO.CurrentBrand != null)
            {
                m_oSelectedBrand = m_oAO.CurrentBrand;
            }
        }
        #endregion  Private Methods
    }
}
