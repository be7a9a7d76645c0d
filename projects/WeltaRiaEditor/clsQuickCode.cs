using System;
using System.Drawing;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Paradigm Plus Quick Code ( Used for Point of Sale App )
    /// Cannot use "What Runs Where" Business objects because we need to use the GDI DLLs for Images, and 
    /// they need to be wrapped in a library that will give the IMAGE object back to the P+ assembly
    /// </summary>
    public class clsQuickCode
    {
        /// <summary>
        /// Default construtor
        /// </summary>
        public clsQuickCode():this(Guid.Empty, string.Empty, string.Empty, string.Empty, QuickCodeTypes.Normal)
        { 
        }
        /// <summary>
        /// Full Constructor
        /// </summary>
        /// <param name="gID">Primary Key</param>
        /// <param name="sName">Name</param>
        /// <param name="sPTImage">Product Tree Image</param>
        /// <param name="sDesc">Description</param>
        /// <param name="eType">Quick Code Type (Normal/ 8 Percent IDU / 8 Percent Fan Coil, etc)</param>
        public clsQuickCode(Guid gID,
                            string sName,
                            string sPTImage,
                            string sDesc,
                            QuickCodeTypes eType)
        {
            // WindowSetID and NumberWide start at 0, StopAtLayout is false, and XMLComp, Drawing
            // and UnitXML stay null until set.
            this.Description = sDesc;
            this.ID = gID;
            this.Name = sName;
            this.ProductTreeImage = sPTImage;
            this.QuickCodeType = eType;
        }

        /// <summary>
        /// Database Primary key
        /// </summary>
        public Guid ID { get; set; }
        /// <summary>
        /// Name for this Quick Code, Shown in UI 
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Come P+ 1.0 "Holdover",  Don't use anymore
        /// </summary>
        public string ProductTreeImage { get; set; }
        /// <summary>
        /// Detailed Description for this Quick Code
        /// </summary>
        public string Description { get; set; }
        /// <summary>
        /// Quick Code Type, used for Cash and Carry canned results
        /// </summary>
        public QuickCodeTypes QuickCodeType { get; set; }
        /// <summary>
        /// WindowSet ID for this Quick Code
        /// </summary>
        public int WindowSetID { get; set; }
        /// <summary>
        /// Number of "Configurable Elements "( Windows in a window set ) that easily fit horizontally into a 
        /// cash and carry area on page 2 of the point of sale app
        /// </summary>
        public int NumberWide { get; set; }
        /// <summary>
        /// Feature for a "Default" Candidate Selection
        /// </summary>
        public bool StopAtLayout { get; set; }

        /// <summary>
        /// Windows format image from the CADComponent for the P+ XMLComp
        /// </summary>
        public Image XMLComp { get; set; }
        /// <summary>
        /// Drawing Image For P+ Configuration
        /// </summary>
        public Image Drawing { get; set; }

        /// <summary>
        /// Serialized Unit XML
        /// </summary>
        public string UnitXML { get; set; }

        /// <summary>
        /// Gives list controls the quick code name; the default constructor makes it empty rather
        /// than null.
        /// </summary>
        public override string ToString()
        {
            return this.Name;
        }
    }
}
