/*
 * Holds touch time settings read from a touchtimeconfiguration XML element. The constructor
 * creates empty integer lists and a default display order of Profile, Quote, Line.
 * LoadConfiguration then overwrites fields from matching child elements, with names compared in
 * lower case, and skips unknown children. The properties return the backing fields, and the lists
 * are exposed as IReadOnlyList over the same List instances, so anything loaded later shows
 * through them. LoadConfiguration is internal, so only this assembly can fill the object.
 */
using System.Collections.Generic;
using System.Xml;
using TormeVex;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Object to configuration application touch time use
    /// </summary>
    public class TouchTimeConfiguration
    {
        #region Init
        /// <summary>
        /// Leaves every list non-null, so callers can enumerate them before or without any load;
        /// the display order keeps its default until a touchtimesdisplayorder element replaces it.
        /// </summary>
        public TouchTimeConfiguration()
        {
            this.m_lCrewSizes = new List<int>();
            this.m_lSkillLevels = new List<int>();
            this.m_lRateTypes = new List<int>();
            m_lstTouchTimesDisplayOrder = new List<TouchTimesContext>();
            // 
            // ATTENTION: IF YOU ARE CHANGING THESE DEFAULT VALUES
            // Make sure you update/check uPC database/object defaults
            // and mimic the logic in uPC for what touch time context to use if exists
            // otherwise, it will error if you just add the context to the list and do not check existence
            // 
            // add default display order
            m_lstTouchTimesDisplayOrder.Add(TouchTimesContext.Profile);
            m_lstTouchTimesDisplayOrder.Add(TouchTimesContext.Quote);
            m_lstTouchTimesDisplayOrder.Add(TouchTimesContext.Line);
        }
        #endregion

        #region Properties
        public bool Enabled
        {
            get { return m_bEnabled; }
        }
        /// <summary>
        /// Null until loaded, because a missing or empty securityforsetup element never assigns it.
        /// </summary>
        public string SecurityForSetup
        {
            get { return m_sSecurityForSetup; }
        }
        public string Security
        {
            get { return m_sSecurity; }
        }
        /// <summary>
        /// Zero unless a defaultinterval element parses, and also zero after an unparseable one,
        /// because TryParse writes its failure result straight into the field.
        /// </summary>
        public int DefaultInterval
        {
            get { return m_iDefaultInterval; }
        }
        public bool HideFactor
        {
            get { return m_bHideFactor; }
        }
        public int DefaultFactor
        {
            get { return m_iDefaultFactor; }
        }
        public int DefaultCutoff
        {
            get { return m_iDefaultCutoff; }
        }
        public bool HideCutoff
        {
            get { return m_bHideCutoff; }
        }
        /// <summary>
        /// Returns the live backing list, which LoadConfiguration appends to, so values loaded
        /// later appear here.
        /// </summary>
        public IReadOnlyList<int> CrewSizes
        {
            get { return m_lCrewSizes; }
        }
        public IReadOnlyList<int> SkillLevels
        {
            get { return m_lSkillLevels; }
        }
        public IReadOnlyList<int> RateTypes
        {
            get { return m_lRateTypes; }
        }
        public bool UseReasonCodes
        {
            get { return m_bUseReasonCodes; }
        }
        public IReadOnlyList<TouchTimesContext> TouchTimesDisplayOrder
        {
            get { return m_lstTouchTimesDisplayOrder; }
        }
        public bool FilterTouchTimes
        {
            get { return m_bFilterTouchTimes; }
        }
        #region Member Variables
        private bool m_bEnabled;
        private bool m_bHideFactor;
        private bool m_bHideCutoff;
        private string m_sSecurityForSetup;
        private string m_sSecurity;
        private int m_iDefaultInterval;
        private int m_iDefaultFactor;
        private int m_iDefaultCutoff;
        private List<int> m_lCrewSizes;
        private List<int> m_lSkillLevels;
        private List<int> m_lRateTypes;
        private bool m_bUseReasonCodes;
        private List<TouchTimesContext> m_lstTouchTimesDisplayOrder;
        private bool m_bFilterTouchTimes;
        #endregion
        #endregion

        #region Loaders
        #region Xml
        /// <summary>
        /// Does nothing for a null node or one with another name. When an element repeats, the last
        /// value wins for scalars, while list elements accumulate across repeats and across
        /// repeated calls.
        /// </summary>
        internal void LoadConfiguration(XmlNode node)
        {
            if (node == null) return;
            if (node.Name.ToLower() != "touchtimeconfiguration") return;
            foreach (XmlNode objNode in node.ChildNodes)
            {
                switch (objNode.Name.ToLower())
                {
                    case "enabled":
                        // TryParse writes straight into the field, so text such as "yes" sets it
                        // to false rather than keeping an earlier value; the same holds for every
                        // TryParse into a field below.
                        bool.TryParse(objNode.InnerText, out m_bEnabled);
                        break;
                    case "securityforsetup":
                        // Only null or empty text is rejected, so whitespace such as "  " passes
                        // and is stored as an empty string after Trim.
                        if (!string.IsNullOrEmpty(objNode.InnerText))
                        {
                            m_sSecurityForSetup = objNode.InnerText.Trim();
                        }
                        break;
                    case "security":
                        if (!string.IsNullOrEmpty(objNode.InnerText))
                        {
                            m_sSecurity = objNode.InnerText.Trim();
                        }
                        break;
                    case "defaultinterval":
                        int.TryParse(objNode.InnerText, out m_iDefaultInterval);
                        break;
                    case "defaultfactor":
                        int.TryParse(objNode.InnerText, out m_iDefaultFactor);
                        break;
                    case "hidefactor":
                        bool.TryParse(objNode.InnerText, out m_bHideFactor);
                        break;
                    case "defaultcutoff":
                        int.TryParse(objNode.InnerText, out m_iDefaultCutoff);
                        break;
                    case "hidecutoff":
                        bool.TryParse(objNode.InnerText, out m_bHideCutoff);
                        break;
                    case "crewsizes":
                        // Appends to the existing list rather than replacing it, and
                        // LoadValuesIntoList drops duplicates.
                        LoadValuesIntoList(m_lCrewSizes, objNode);
                        break;
                    case "skilllevels":
                        LoadValuesIntoList(m_lSkillLevels, objNode);
                        break;
                    case "ratetypes":
                        LoadValuesIntoList(m_lRateTypes, objNode);
                        break;
                    case "usereasoncodes":
                        bool.TryParse(objNode.InnerText, out m_bUseReasonCodes);
                        break;
                    // The defaults are cleared before parsing, so an element with no valid
                    // integers leaves the order empty rather than falling back to Profile, Quote,
                    // Line.
                    case "touchtimesdisplayorder":
                        // clear out the defaults
                        m_lstTouchTimesDisplayOrder.Clear();
                        // get the contexts, 1,2,3
                        List<string> lstOrder = GetListFromDelimitedString(objNode.InnerText, ",");
                        foreach (string sContext in lstOrder)
                        {
                            int iContext = 0;
                            // Integer parsing accepts surrounding spaces, so "1, 2,x" yields
                            // contexts 1 and 2, and "x" is skipped.
                            if (int.TryParse(sContext, out iContext))
                            {
                                // The enum cast does no range check, so a number such as 9 is
                                // added even if no TouchTimesContext member has that value.
                                m_lstTouchTimesDisplayOrder.Add((TouchTimesContext)iContext);
                            }
                        }
                        break;
                    case "filtertouchtimes":
                        bool.TryParse(objNode.InnerText, out m_bFilterTouchTimes);
                        break;
                }
            }
        }
        /// <summary>
        /// Will get all child inner text as ints. Expects bad values to fail and not be added.
        /// </summary>
        /// <param name="CurrentList">List to add int values to</param>
        /// <param name="ConfigurationNode">XmlNode containing ints in child nodes</param>
        private void LoadValuesIntoList(List<int> CurrentList, XmlNode ConfigurationNode)
        {
            // Uses each child's inner text regardless of element name. Values that fail to parse
            // or are already present are skipped, so children 2, 3, 2, a give [2, 3] in order of
            // first appearance.
            foreach (XmlNode objNode in ConfigurationNode.ChildNodes)
            {
                int iValue = 0;
                if (int.TryParse(objNode.InnerText, out iValue) && !CurrentList.Contains(iValue))
                {
                    CurrentList.Add(iValue);
                }
            }
        }

        /// <summary>
        /// Gets a list of strings from a delimited string.
        /// </summary>
        /// <param name="Input">Delimited string data</param>
        private List<string> GetListFromDelimitedString(string Input, string delimiter)
        {
            List<string> lst = new List<string>();
            // Each character of the delimiter string becomes its own separator, so ";," would
            // split on either character.
            char[] delimiters = delimiter.ToCharArray();
            // RemoveEmptyEntries drops the empty pieces that repeated or trailing commas produce,
            // as in "1,,2,", but pieces made only of spaces are kept.
            foreach (string s in Input.Split(delimiters, System.StringSplitOptions.RemoveEmptyEntries))
            {
                lst.Add(s);
            }
            return lst;
        }
        #endregion
        #endregion
    }
}
