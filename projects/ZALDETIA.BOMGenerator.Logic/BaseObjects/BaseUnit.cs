/*
 * Describes one base unit by an ID, a set of descriptive attribute strings with matching nullable
 * numeric IDs, a type, a list of assigned assemblies and an untyped slot for caller data. The
 * attribute strings feed two derived values: LongDescription, which ToString also returns, and
 * TemplateOrder, which counts how many of them are filled in. Clone gives a new object with the
 * same ID, strings, numeric IDs and type.
 */
using System;
using WeltaRiaEditor;

namespace ZALDETIA.BOMGenerator.Logic.BaseObjects
{
    public class BaseUnit : ICloneable
    {
        private string sID = "";
        private string sShortDescription = "";                  // Use WindowTypeID for Windows, Mull Model Number for Mulls
        private string sSeries = "";
        private string sProductType = "";
        private string sShape = "";
        private string sProductConfiguration = "";
        private string sBaseProductType = "";
        private string sSubUnitType = "";
        /// <summary>
        /// Starts as an empty list, so AssignedAssemblies is non-null on a new object unless a
        /// caller assigns null.
        /// </summary>
        private AssemblyList oAssignedAssemblies = new AssemblyList();
        private BaseUnitTypes oType;
        /// <summary>
        /// Opaque to this class: it is stored and returned but never read here, and Clone leaves it
        /// out.
        /// </summary>
        private object oUserData;

        public BaseUnit()
        {
        }

        // Used to uniquely identify base windows, and subassemblies.
        // Assemblies have this property set based on this value, as well.
        public string ID
        {
            get { return sID; }
            set { sID = value; }
        }

        // Used to display a uniwue description for base windows and mulls
        public string ShortDescription
        {
            get { return sShortDescription; }
            set { sShortDescription = value; }
        }

        // Used to display all attrivutes of the base window in one single string
        public string LongDescription
        {
            get
            {
                // Joins the short description and six attributes in fixed order with " - "; empty
                // attributes still leave their separators, so sparse units show runs of
                // consecutive dashes.
                return sShortDescription + " - " + sSeries + " - " + sProductType + " - " + sShape + " - " + sProductConfiguration + " - " + sBaseProductType + " - " + sSubUnitType;
            }
        }

        public string Series
        {
            get { return sSeries; }
            set { sSeries = value; }
        }

        public string ProductType
        {
            get { return sProductType; }
            set { sProductType = value; }
        }

        public string Shape
        {
            get { return sShape; }
            set { sShape = value; }
        }

        public string ProductConfiguration
        {
            get { return sProductConfiguration; }
            set { sProductConfiguration = value; }
        }

        public string BaseProductType
        {
            get { return sBaseProductType; }
            set { sBaseProductType = value; }
        }

        public string SubUnitType
        {
            get { return sSubUnitType; }
            set { sSubUnitType = value; }
        }

        /// <summary>
        /// Numeric counterparts of the attribute strings; null means not set, and nothing here
        /// keeps them in step with the strings.
        /// </summary>
        public int? SeriesID { get; set; }
        public int? ProductTypeID { get; set; }
        public int? ShapeID { get; set; }
        public int? BaseProductTypeID { get; set; }
        public int? ProductConfigurationID { get; set; }
        public int? SubUnitTypeID { get; set; }
    

        public AssemblyList AssignedAssemblies
        {
            get { return oAssignedAssemblies; }
            set { oAssignedAssemblies = value; }
        }

        public BaseUnitTypes Type
        {
            get { return oType; }
            set { oType = value; }
        }

        public object UserData
        {
            get
            {
                return oUserData;
            }
            set
            {
                oUserData = value;
            }
        }   

        // keeps track of attribute and structure weight for sclculating largest
        // base window to use when assigning base templates to bases.
        public int TemplateOrder
        {
            get
            {
                // Builds one X/O flag per field, in the order Series, ProductType, Shape,
                // ProductConfiguration, BaseProductType, SubUnitType, ShortDescription, then
                // counts the X flags. Example: with only Series and Shape non-empty the flags are
                // "XOXOOOO" and the result is 2. The range is 0 to 7, and ID is not counted.
                String sWeightString = "";
                int ReturnValue = 0;
                bool bSeries = (Series.Length > 0);
                bool bProductType = (ProductType.Length > 0);
                bool bShape = (Shape.Length > 0);
                bool bProductConfiguration = (ProductConfiguration.Length > 0);
                bool bBaseProductType = (BaseProductType.Length > 0);
                bool bSubUnitType = (SubUnitType.Length > 0);
                bool bShortDescription = (ShortDescription.Length > 0);

                if (bSeries) sWeightString += "X"; else sWeightString += "O";
                if (bProductType) sWeightString += "X"; else sWeightString += "O";
                if (bShape) sWeightString += "X"; else sWeightString += "O";
                if (bProductConfiguration) sWeightString += "X"; else sWeightString += "O";
                if (bBaseProductType) sWeightString += "X"; else sWeightString += "O";
                if (bSubUnitType) sWeightString += "X"; else sWeightString += "O";
                if (bShortDescription) sWeightString += "X"; else sWeightString += "O";

                foreach (char oFlag in sWeightString)
                {
                    if (oFlag.ToString() == "X") ReturnValue++;
                }   // foreach (char oFlag in sWeightString)

                return ReturnValue;
            }   // get
        }   // TemplateOrder

        public override string ToString()
        {
            return LongDescription;
        }   // ToString()

        public object Clone()
        {
            // AssignedAssemblies and UserData are not copied: the clone gets its own new empty
            // list from the field initializer and a null UserData, so a caller needing them on the
            // copy must set them separately.
            BaseUnit tObj = new BaseUnit();

            tObj.ID = this.ID;
            tObj.ShortDescription = this.ShortDescription;
            tObj.Series = this.Series;
            tObj.ProductType = this.ProductType;
            tObj.Shape = this.Shape;
            tObj.ProductConfiguration = this.ProductConfiguration;
            tObj.BaseProductType = this.BaseProductType;
            tObj.SubUnitType = this.SubUnitType;
            tObj.Type = this.Type;
            tObj.SeriesID = this.SeriesID;
            tObj.ProductTypeID = this.ProductTypeID;
            tObj.ShapeID = this.ShapeID;
            tObj.BaseProductTypeID = this.BaseProductTypeID;
            tObj.ProductConfigurationID = this.ProductConfigurationID;
            tObj.SubUnitTypeID = this.SubUnitTypeID;

            return tObj;
        }   // Clone()
    }
}
