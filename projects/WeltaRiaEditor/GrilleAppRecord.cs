/*
 * Holds one grille application's settings as mutable properties: identifier numbers, display and
 * help text, several float offsets and thicknesses, and two inclusion flags. Every property is a
 * plain get/set over its own field with no checks, so any value, including negatives or null
 * strings, is stored as given. The parameterless constructor supplies the defaults. The
 * two-argument constructor chains to it and then overwrites only the identifier and name. Clone
 * copies every field into a fresh instance, and ToString returns the display name.
 */
using System;

namespace WeltaRiaEditor
{
    public class GrilleAppRecord
    {
        private int m_iGAI;
        private int m_iTDL;
        private int m_iOrder;
        private string m_sDisplayName;
        private string m_sHelpImage;
        private string m_sHelpDesc;
        private float m_fBarThick;
        private float m_fExtOffset;
        private float m_fIntOffset;
        private float m_fInternalOffset;
        private float m_fLSOHead;
        private float m_fLSOSide;
        private float m_fMinDist;
        private bool m_bIncludeInGC;
        private bool m_bIncludeInPref;

        #region Constructors

        /// <summary>
        /// Defaults: GAI, TDL and Order start at -1, every float starts at 0, strings and HoverText
        /// start empty, and both inclusion flags start true, so a new record counts as included
        /// until a caller clears a flag.
        /// </summary>
        public GrilleAppRecord()
        {
            m_iGAI = -1;
            m_sDisplayName = "";
            m_fBarThick = 0.0f;
            m_fExtOffset = 0.0f;
            m_fInternalOffset = 0.0f;
            m_fIntOffset = 0.0f;
            m_fLSOHead = 0.0f;
            m_fLSOSide = 0.0f;
            m_fMinDist = 0.0f;
            m_iOrder = -1;
            m_iTDL = -1;
            m_sHelpDesc = "";
            m_sHelpImage = "";
            m_bIncludeInGC = true;
            m_bIncludeInPref = true;
            HoverText = String.Empty;
        }
        /// <summary>
        /// Chains to the parameterless constructor first, so every other field still gets its
        /// default before GAI and the display name are overwritten; a null sDisplayName is stored
        /// as null.
        /// </summary>
        public GrilleAppRecord(int iGAI, string sDisplayName)
            : this()
        {
            m_iGAI = iGAI;
            m_sDisplayName = sDisplayName;
        }

        #endregion

        #region Properties
        public int GAI
        {
            get { return m_iGAI; }
            set { m_iGAI = value; }
        }   // int GAI
        public int TDL
        {
            get { return m_iTDL; }
            set { m_iTDL = value; }
        }   // int TDL
        public int Order
        {
            get { return m_iOrder; }
            set { m_iOrder = value; }
        }   // int Order
        public string DisplayName
        {
            get { return m_sDisplayName; }
            set { m_sDisplayName = value; }
        }   // string DisplayName
        public string HelpImage
        {
            get { return m_sHelpImage; }
            set { m_sHelpImage = value; }
        }  // string HelpImage
        public string HelpDesc
        {
            get { return m_sHelpDesc; }
            set { m_sHelpDesc = value; }
        }   // string HelpDesc
        public float BarThickness
        {
            get { return m_fBarThick; }
            set { m_fBarThick = value; }
        }   // float BarThickness
        public float ExteriorOffset
        {
            get { return m_fExtOffset; }
            set { m_fExtOffset = value; }
        }   // float ExteriorOffset
        public float InteriorOffset
        {
            get { return m_fIntOffset; }
            set { m_fIntOffset = value; }
        }   // float InteriorOffset
        /// <summary>
        /// Kept in its own field, separate from InteriorOffset; the two are set, read and cloned
        /// independently of each other.
        /// </summary>
        public float InternalOffset
        {
            get { return m_fInternalOffset; }
            set { m_fInternalOffset = value; }
        }
        public float LightSpeedOffsetHead
        {
            get { return m_fLSOHead; }
            set { m_fLSOHead = value; }
        }   // float LightSpeedOffsetHead
        public float LightSpeedOffsetSide
        {
            get { return m_fLSOSide; }
            set { m_fLSOSide = value; }
        }   // float LightSpeedOffsetSide
        public float MinDistance
        {
            get { return m_fMinDist; }
            set { m_fMinDist = value; }
        }   // float MinDistance
        public bool IncludeInGC
        {
            get { return m_bIncludeInGC; }
            set { m_bIncludeInGC = value; }
        }
        public bool IncludeInPref
        {
            get { return m_bIncludeInPref; }
            set { m_bIncludeInPref = value; }
        }

        /// <summary>
        /// Unlike the other properties this one is auto-implemented; its empty default comes from
        /// the parameterless constructor.
        /// </summary>
        public string HoverText { get; set; }
        #endregion

        #region Methods

        /// <summary>
        /// Returns a clone of the grille application.
        /// </summary>
        public GrilleAppRecord Clone()
        {
            // Starts from the two-argument constructor, which sets GAI and the name, then copies
            // the remaining thirteen fields and HoverText directly; a field added to the class
            // keeps its default in clones unless it is also copied here.
            GrilleAppRecord oGrilleAppRecord = new GrilleAppRecord(m_iGAI, m_sDisplayName);
            oGrilleAppRecord.m_fBarThick = m_fBarThick;
            oGrilleAppRecord.m_fExtOffset = m_fExtOffset;
            oGrilleAppRecord.m_fInternalOffset = m_fInternalOffset;
            oGrilleAppRecord.m_fIntOffset = m_fIntOffset;
            oGrilleAppRecord.m_fLSOHead = m_fLSOHead;
            oGrilleAppRecord.m_fLSOSide = m_fLSOSide;
            oGrilleAppRecord.m_fMinDist = m_fMinDist;
            oGrilleAppRecord.m_iOrder = m_iOrder;
            oGrilleAppRecord.m_iTDL = m_iTDL;
            // Strings are immutable, so sharing these references still leaves the clone
            // independent of the source.
            oGrilleAppRecord.m_sHelpDesc = m_sHelpDesc;
            oGrilleAppRecord.m_sHelpImage = m_sHelpImage;
            oGrilleAppRecord.m_bIncludeInGC = m_bIncludeInGC;
            oGrilleAppRecord.m_bIncludeInPref = m_bIncludeInPref;
            oGrilleAppRecord.HoverText = HoverText;
            return oGrilleAppRecord;
        }   // GrilleAppRecord.Clone()

        /// <summary>
        /// Display Name
        /// </summary>
        /// <returns></returns>
        public override String ToString()
        {
            // Returns the raw field, so a record whose name was set to null yields null here
            // rather than an empty string.
            return this.m_sDisplayName;
        }
        #endregion
    }
}
