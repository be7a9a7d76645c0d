/*
 * Holds one grille pattern's settings as mutable properties: its identifier, order, display and
 * help text, a parent pattern id, a standard-pattern flag, a backend name and two inclusion flags.
 * The parameterless constructor supplies the defaults, and the two-argument constructor chains to
 * it and then sets only the identifier and name. Clone copies every field into a new instance, and
 * ToString returns the display name.
 */
using System;

namespace WeltaRiaEditor
{
    public class GrillePatternRecord
    {
        private int m_iGPI;
        private int m_iOrder;
        private string m_sDisplayName;
        private string m_sHelpImage;
        private string m_sHelpDesc;
        private int m_ParentGrillePatternID;
        private bool m_IsStandardPattern;
        private string m_BackendName;
        private bool m_IncludeInGC;
        private bool m_IncludeInPref;

        #region Constructors

        /// <summary>
        /// The numeric ids start at -1, strings start empty, IsStandardPattern starts false and
        /// both inclusion flags start true.
        /// </summary>
        public GrillePatternRecord()
        {
            m_iGPI = -1;
            m_sDisplayName = "";
            m_iOrder = -1;
            m_sHelpDesc = "";
            m_sHelpImage = "";
            m_ParentGrillePatternID = -1;
            m_IsStandardPattern = false;
            m_BackendName = "";
            m_IncludeInGC = true;
            m_IncludeInPref = true;
        }
        /// <summary>
        /// Runs the parameterless constructor first, so only GPI and the name differ from the
        /// defaults.
        /// </summary>
        public GrillePatternRecord(int iGPI, string sDisplayName)
            : this()
        {
            m_iGPI = iGPI;
            m_sDisplayName = sDisplayName;
        }

        #endregion

        #region Properties
        public int GPI
        {
            get { return m_iGPI; }
            set { m_iGPI = value; }
        }

        public int Order
        {
            get { return m_iOrder; }
            set { m_iOrder = value; }
        }
        public string DisplayName
        {
            get { return m_sDisplayName; }
            set { m_sDisplayName = value; }
        }
        public string HelpImage
        {
            get { return m_sHelpImage; }
            set { m_sHelpImage = value; }
        }
        public string HelpDescription
        {
            get { return m_sHelpDesc; }
            set { m_sHelpDesc = value; }
        }

        public int ParentGrillePatternID
        {
            get { return m_ParentGrillePatternID; }
            set { m_ParentGrillePatternID = value; }
        }

        public bool IsStandardPattern
        {
            get { return m_IsStandardPattern; }
            set { m_IsStandardPattern = value; }
        }

        public string BackendName
        {
            get { return m_BackendName; }
            set { m_BackendName = value; }
        }
        public bool IncludeInGC
        {
            get { return m_IncludeInGC; }
            set { m_IncludeInGC = value; }
        }

        public bool IncludeInPref
        {
            get { return m_IncludeInPref; }
            set { m_IncludeInPref = value; }
        }

        #endregion

        /// <summary>
        /// Returns a clone of the grille pattern.
        /// </summary>
        public GrillePatternRecord Clone()
        {
            // Builds from the two-argument constructor and then copies the other eight fields
            // directly; a field added to the class must also be copied here, or clones keep its
            // default.
            GrillePatternRecord oGrillePatternRecord = new GrillePatternRecord(m_iGPI, m_sDisplayName);
            oGrillePatternRecord.m_iOrder = m_iOrder;
            oGrillePatternRecord.m_sHelpDesc = m_sHelpDesc;
            oGrillePatternRecord.m_sHelpImage = m_sHelpImage;
            oGrillePatternRecord.m_ParentGrillePatternID = m_ParentGrillePatternID;
            oGrillePatternRecord.m_IsStandardPattern = m_IsStandardPattern;
            oGrillePatternRecord.m_BackendName = m_BackendName;
            oGrillePatternRecord.m_IncludeInGC = m_IncludeInGC;
            oGrillePatternRecord.m_IncludeInPref = m_IncludeInPref;
            return oGrillePatternRecord;
        }

        /// <summary>
        /// Display Name
        /// </summary>
        /// <returns></returns>
        public override String ToString()
        {
            // Returns the raw field, so a null display name gives null.
            return this.m_sDisplayName;
        }
    }
}
