/*
 * Describes one template record and provides ordering, equality, copying and change reporting for
 * it. The record holds a type, numeric ID, backend and display names, WID and WSID strings, an
 * active flag, a profile series backend name, an image path and an optional series family.
 * CompareTo orders by type and then by ID, and sorting through IComparable uses that order. Equals
 * and GetChangesFromTemplate both compare field by field, but only Equals looks at ID. A static
 * constructor builds the shared ProductConfigStandard instance before the class is first used.
 */
using System;
using System.Collections.Generic;

namespace WeltaRiaEditor
{
    [Serializable]
    public class Template : IComparable
    {
        private TemplateTypes m_eType;
        private int m_iID;
        /// <summary>
        /// String fields start empty rather than null; Equals calls instance Equals on several of
        /// them, and that needs a non-null value on this side.
        /// </summary>
        private string m_sBackendName = string.Empty;
        private string m_sDisplayName = string.Empty;
        private string m_sWID = string.Empty;
        private string m_sWSID = string.Empty;
        private bool m_bActive = true;
        private string m_sProfileSeriesBackendName = string.Empty;
        private string m_ImagePath = string.Empty;

        /// <summary>
        /// Built once in the static constructor and shared by every caller that reads it; because
        /// it is a public field, it can be reassigned.
        /// </summary>
        public static Template ProductConfigStandard;

        #region Properties
        public TemplateTypes Type
        {
            get { return m_eType; }
            set { m_eType = value; }
        }

        public int ID
        {
            get { return m_iID; }
            set { m_iID = value; }
        }

        public string BackendName
        {
            get { return m_sBackendName; }
            set { m_sBackendName = value; }
        }

        public string DisplayName
        {
            get { return m_sDisplayName; }
            set { m_sDisplayName = value; }
        }

        public string WID
        {
            get { return m_sWID; }
            set { m_sWID = value; }
        }

        public string WSID
        {
            get { return m_sWSID; }
            set { m_sWSID = value; }
        }

        public bool Active
        {
            get { return m_bActive; }
            set { m_bActive = value; }
        }

        /// <summary>
        /// Nullable: null means no series family. Equals, Clone and GetChangesFromTemplate all
        /// treat null as a distinct value.
        /// </summary>
        public int? SeriesFamilyID { get; set; }

        public string ProfileSeriesBackendName
        {
            get { return m_sProfileSeriesBackendName; }
            set { m_sProfileSeriesBackendName = value; }
        }

        public string ImagePath
        {
            get { return m_ImagePath; }
            set { m_ImagePath = value; }
        }
        #endregion

        #region Methods

        #region Constructors
        /// <summary>
        /// Type starts as NotSpecified and ID as 0; the other fields keep their initializers (empty
        /// strings, Active true, SeriesFamilyID null).
        /// </summary>
        public Template()
        {
            m_eType = TemplateTypes.NotSpecified;
            m_iID = 0;
        }
        #endregion

        #region ToString
        /// <summary>
        /// Display Name
        /// </summary>
        /// <returns></returns>
        public override String ToString()
        {
            // Guards against DisplayName having been set to null, so callers always receive a
            // string.
            if (m_sDisplayName != null)
            {
                return m_sDisplayName;
            }
            return String.Empty;
        }
        #endregion

        #region CompareTo
        /// <summary>
        /// Orders templates by Type first and by ID only within the same type; for example, two
        /// templates of one type with IDs 3 and 10 give a negative result, so 3 sorts first. A null
        /// or non-Template argument returns 1, which places this instance after it.
        /// </summary>
        public int CompareTo(object obj)
        {
            if ((obj != null) && (obj is Template))
            {
                // Convert type to template
                Template OtherTemplate = (Template)obj;

                // Is the type different?
                if (this.m_eType != OtherTemplate.m_eType)
                {
                    // Use type for sorting
                    return this.m_eType.CompareTo(OtherTemplate.m_eType);
                }
                else
                {
                    // Sort on the ID
                    return this.m_iID.CompareTo(OtherTemplate.m_iID);
                }

            }
            else
            {
                return 1;
            }
        }
        #endregion

        #region Static Constructor
        /// <summary>
        /// Runs once before the class is first used and builds ProductConfigStandard as active,
        /// with backend name Standard, ID 0 and type ProductConfiguration; its display name is read
        /// from the localized string resources.
        /// </summary>
        static Template()
        {
            // Create the standard product configuration
            ProductConfigStandard = new Template();
            ProductConfigStandard.Active = true;
            ProductConfigStandard.BackendName = "Standard";
            ProductConfigStandard.DisplayName = PKToolsBusinessLogic.Strings.StandardProductConfiguration;
            ProductConfigStandard.ID = 0;
            ProductConfigStandard.Type = TemplateTypes.ProductConfiguration;
        }
        #endregion

        #region Equals (to another template)
        /// <summary>
        /// Compares Type first, then ID, BackendName, DisplayName, WID, WSID, Active,
        /// ProfileSeriesBackendName, ImagePath and SeriesFamilyID; a null SeriesFamilyID on both
        /// sides compares equal. This is an overload, not an override of object.Equals, so it only
        /// runs where the argument is statically typed as Template.
        /// </summary>
        public bool Equals(Template oTemplate)
        {
            if (oTemplate is null)
                return true;

            if (this.Type == oTemplate.Type)
            {
                if ((this.ID.Equals(oTemplate.ID) == true) &&
                    (this.BackendName.Equals(oTemplate.BackendName) == true) &&
                    (this.DisplayName.Equals(oTemplate.DisplayName) == true) &&
                    (this.WID.Equals(oTemplate.WID) == true) &&
                    (this.WSID.Equals(oTemplate.WSID) == true) &&
                    (this.Active.Equals(oTemplate.Active) == true) &&
                    this.m_sProfileSeriesBackendName == oTemplate.m_sProfileSeriesBackendName &&
                    this.m_ImagePath == oTemplate.m_ImagePath &&
                    this.SeriesFamilyID == oTemplate.SeriesFamilyID)
                {
                    return true;
                }
            }
            return false;
        }
        #endregion

        #region Clone
        public Template Clone()
        {
            // The object initializer may set the private fields because it sits inside the class;
            // all ten values are copied, and the strings are shared immutable references.
            return new Template
            {
                Active = this.Active,
                BackendName = this.BackendName,
                DisplayName = this.DisplayName,
                ID = this.ID,
                Type = this.Type,
                WID = this.WID,
                WSID = this.WSID,
                m_sProfileSeriesBackendName = this.m_sProfileSeriesBackendName,
                m_ImagePath = this.m_ImagePath,
                SeriesFamilyID = this.SeriesFamilyID
            };
        }
        #endregion

        #region Get Changes
        /// <summary>
        /// Builds readable lines describing how this template differs from compareTemplate,
        /// treating compareTemplate as the old state and this as the new one; the list is empty
        /// when nothing compared differs. ID is not compared. Lines follow a fixed order: display
        /// name, backend name, WSID, WID, active, type, profile series backend name, image path,
        /// series family.
        /// </summary>
        public List<string> GetChangesFromTemplate(Template compareTemplate)
        {
            List<string> listChanges = new List<string>();

            if (this.DisplayName != compareTemplate.DisplayName)
            {
                listChanges.Add("The display name changed from " + compareTemplate.DisplayName + " to " + this.DisplayName + ".");
            }

            if (this.BackendName != compareTemplate.BackendName)
            {
                listChanges.Add("The backend name changed from " + compareTemplate.BackendName + " to " + this.BackendName + ".");
            }

            if (this.WSID != compareTemplate.WSID)
            {
                listChanges.Add("The Windowset ID changed from " + compareTemplate.WSID + " to " + this.WSID + ".");
            }

            if (this.WID != compareTemplate.WID)
            {
                listChanges.Add("The Window ID changed from " + compareTemplate.WID + " to " + this.WID + ".");
            }

            if (this.Active != compareTemplate.Active)
            {
                // Only the new state is reported; for example, Active false on compareTemplate and
                // true on this gives "The template was activated."
                listChanges.Add("The template was " + ((this.Active) ? "activated." : "deactivated."));
            }

            if (this.Type != compareTemplate.Type)
            {
                listChanges.Add("The template type changed from " + compareTemplate.Type.ToString() +
                                " to " + this.Type.ToString() + ".");
            }

            if (this.ProfileSeriesBackendName != compareTemplate.ProfileSeriesBackendName)
            {
                listChanges.Add("The template ProfileSeriesBackendName changed from " + compareTemplate.ProfileSeriesBackendName +
                                " to " + this.ProfileSeriesBackendName + ".");
            }

            if (this.ImagePath != compareTemplate.ImagePath)
            {
                listChanges.Add("The template ImagePath changed from " + compareTemplate.ImagePath +
                                " to " + this.ImagePath + ".");
            }

            if (this.SeriesFamilyID != compareTemplate.SeriesFamilyID)
            {
                // A null SeriesFamilyID is written as NULL, so a change from null to 4 reads
                // "changed from NULL to 4."
                listChanges.Add("The template SeriesFamilyID changed from " + (compareTemplate.SeriesFamilyID == null ? "NULL": compareTemplate.SeriesFamilyID.ToString()) +
                    " to " + (this.SeriesFamilyID == null ? "NULL": this.SeriesFamilyID.ToString()) + ".");
            }

            return listChanges;
        }
        #endregion

        #endregion

    }
}
