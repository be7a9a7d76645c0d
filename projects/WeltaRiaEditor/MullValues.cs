using System;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Type that represents a row in the Mull value table.
    /// </summary>
    public class MullValues
    {
        #region Properties

        /// <summary>
        /// Unique identifier used while creating the data source.
        /// </summary>
        public Guid ID { get; set; }

        /// <summary>
        /// Is the mull option visible.
        /// </summary>
        public bool Visible { get; set; }

        /// <summary>
        /// Order used when creating data source.
        /// </summary>
        public int MullOrder { get; set; }

        /// <summary>
        /// Is it a vertical or horizontal mull
        /// </summary>
        public MullOrientations MullOrientation { get; set; }

        /// <summary>
        /// What mull type is this?
        /// </summary>
        public MullTypes MullType { get; set; }

        /// <summary>
        /// Display name
        /// </summary>
        public string DisplayName { get; set; }

        /// <summary>
        /// Optional backend name
        /// </summary>
        public string BackendName { get; set; }

        /// <summary>
        /// Mull value
        /// </summary>
        public float MullValue { get; set; }

        /// <summary>
        /// Path/name to mull image
        /// </summary>
        public string HelpImageLocation { get; set; }

        /// <summary>
        /// Some descriptive text for the image at the given location.
        /// </summary>
        public string HelpImageDescription { get; set; }

        /// <summary>
        /// Indicated one or more mull option which share this mull value.
        /// </summary>
        public List<int> AssociatedMullOptions { get; set; }

        /// <summary>
        /// Description of the mull variable. We build this from the display name,
        /// type and orientation.
        /// </summary>
        public string Description
        {
            get
            {
                // A space is added only when the text before it is not empty. For example, "Left"
                // with type text T and orientation text O gives "Left T O"; an empty DisplayName
                // gives "T O".
                String strRet = this.DisplayName.Trim();
                strRet = strRet + ((strRet == "") ? "" : " ") + EnumUIStaticLibrary.GetLocalizedName(this.MullType, PKToolsBusinessLogic.Strings.ResourceManager);
                return strRet + ((strRet == "") ? "" : " ") + EnumUIStaticLibrary.GetLocalizedName(this.MullOrientation, PKToolsBusinessLogic.Strings.ResourceManager);
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public MullValues()
        {
            this.MullValue = 0.0f;
            // Stays Guid.Empty until an ID is assigned to it.
            this.ID = Guid.Empty;
            this.MullOrder = 0;
            // A new row is a hidden, vertical factory mull with value 0 until its properties are
            // set.
            this.MullOrientation = MullOrientations.Vertical;
            this.MullType = MullTypes.FactoryMull;
            this.Visible = false;
            this.BackendName = String.Empty;
            this.DisplayName = String.Empty;
            this.HelpImageDescription = String.Empty;
            this.HelpImageLocation = String.Empty;
        }

        #endregion

        /// <summary>
        /// Display Name
        /// </summary>
        /// <returns></returns>
        public override String ToString()
        {
            // Returns BackendName, not DisplayName, so list controls bound without a DisplayMember
            // show the backend name.
            return this.BackendName;
        }
    }
}
