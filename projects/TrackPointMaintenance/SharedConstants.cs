/*
 * Holds the shared names and texts the maintenance screens look up: data table names, relation
 * names, primary key constraint names, message templates, a message box caption, an XML file name,
 * the color for modified rows, a tab caption and two unit of measure labels. Every member is a
 * const string except the row color. SharedFunctions uses the caption, the row color and the unit
 * of measure labels directly.
 */
using System.Drawing;

namespace TrackPointMaintenance
{
    /// <summary>
    /// Static and never instantiated; each member is read as SharedConstants.NAME.
    /// </summary>
    public static class SharedConstants
    {
        #region Table Names

        /// <summary>
        /// Table names; a table is found by this exact text, so any place that writes the literal
        /// instead of the constant stops matching if a value here changes.
        /// </summary>
        public const string BRANCHES_TABLE = "Branches";
        public const string BRANDS_TABLE = "Brands";
        public const string COMPANIES_TABLE = "Companies";
        public const string CURRENCIES_TABLE = "Currencies";
        public const string DISCOUNT_TABLE = "Discounts";
        public const string INTEGRATIONGROUPS_TABLE = "IntegrationGroups";
        public const string ITEMGROUPS_TABLE = "ItemGroups";
        public const string ITEMTYPES_TABLE = "ItemTypes";
        public const string ITEMLOCATIONS_TABLE = "ItemLocations";
        public const string ITEMMASTERS_TABLE = "ItemMasters";
        public const string ITEMMASTERS_LIMITED_INFO_TABLE = "ItemMastersLimitedInfo";
        public const string MULTISITES_TABLE = "MultiSites";
        public const string PARENTBRANCHES_TABLE = "ParentBranches";
        public const string STANDARDCOSTING_TABLE = "ItemMasterStandardCosting";
        public const string UNITSOFMEASURE_TABLE = "UnitsOfMeasure";
        public const string VENDORS_TABLE = "Vendors";
        public const string VENDORPARTLOCATIONS_TABLE = "VendorPartLocations";
        public const string VENDORTERMS_TABLE = "VendorTerms";
        public const string DISCOUNTCODES_TABLE = "DiscountCodes";
        public const string BRANCHSUBLOCATIONS_TABLE = "BranchSubLocations";
        public const string PARADIGMPLUSPARTS_PARTS_TABLE = "ParadigmPlusParts_Parts";
        public const string PARADIGMPLUSPARTS_PRODUCTS_TABLE = "ParadigmPlusParts_Products";
        public const string PARADIGMPLUSPARTS_CATALOGS_TABLE = "ParadigmPlusParts_Catalogs";
        public const string PARADIGMPLUSPARTS_BRANDS_TABLE = "ParadigmPlusParts_Brands";
        public const string PARADIGMPLUSPARTS_STYLESSHAPES_TABLE = "ParadigmPlusParts_StylesShapes";
        public const string PARADIGMPLUSPARTS_PKBRANDSTOBRANDS_TABLE = "ParadigmPlusParts_PKBrandsToBrands";

        #endregion

        #region Relation Names

        /// <summary>
        /// Relation names. The last one ends in ParadigmPlusParts rather than the full
        /// ParadigmPlusParts_Parts table name, so these cannot be built by joining two table
        /// constants.
        /// </summary>
        public const string BRANCHES_TO_BRANCHSUBLOCATIONS_RELATION = "BranchesToBranchSubLocations";
        public const string BRANCHES_TO_ITEMLOCATIONS_RELATION = "BranchesToItemLocations";
        public const string BRANCHES_TO_VENDORPARTLOCATIONS_RELATION = "BranchesToVendorPartLocations";
        public const string ITEMGROUPS_TO_ITEMMASTERS_RELATION = "ItemGroupsToItemMasters";
        public const string ITEMTYPES_TO_ITEMMASTERS_RELATION = "ItemTypesToItemMasters";
        public const string ITEMMASTERS_TO_ITEMLOCATIONS_RELATION = "ItemMastersToItemLocations";
        public const string ITEMMASTERS_TO_STANDARDCOSTING_RELATION = "ItemMastersToItemMasterStandardCosting";
        public const string ITEMMASTERS_TO_UNITSOFMEASURE_RELATION = "ItemMastersToUnitsOfMeasure";
        public const string ITEMMASTERS_TO_VENDORPARTLOCATIONS_RELATION = "ItemMastersToVendorPartLocations";
        public const string PARENTBRANCHES_TO_BRANCHES_RELATION = "ParentBranchesToBranches";
        public const string VENDORS_TO_VENDORPARTLOCATIONS_RELATION = "VendorsToVendorPartLocations";
        public const string ITEMMASTERS_TO_PARADIGMPLUSPARTS_PARTS_RELATION = "ItemMastersToParadigmPlusParts";

        #endregion

        #region PK Constraint Names

        /// <summary>
        /// Each name is PK_ plus a table name, except PARADIGMPLUSPARTS_PK, which is
        /// PK_ParadigmPlusParts rather than PK_ParadigmPlusParts_Parts.
        /// </summary>
        public const string BRANCHES_PK = "PK_Branches";
        public const string BRANCHSUBLOCATIONS_PK = "PK_BranchSubLocations";
        public const string ITEMGROUPS_PK = "PK_ItemGroups";
        public const string ITEMTYPES_PK = "PK_ItemTypes";
        public const string ITEMLOCATIONS_PK = "PK_ItemLocations";
        public const string ITEMMASTERS_PK = "PK_ItemMasters";
        public const string PARENTBRANCHES_PK = "PK_ParentBranches";
        public const string STANDARDCOSTING_PK = "PK_ItemMasterStandardCosting";
        public const string UNITSOFMEASURE_PK = "PK_UnitsOfMeasure";
        public const string VENDORS_PK = "PK_Vendors";
        public const string VENDORPARTLOCATIONS_PK = "PK_VendorPartLocations";
        public const string PARADIGMPLUSPARTS_PK = "PK_ParadigmPlusParts";

        #endregion

        #region Error Messages

        /// <summary>
        /// A whole-row message used as is, unlike the templates below, which take a field name at
        /// {0}.
        /// </summary>
        public const string ROW_MISSING_DATA = "This row is missing required data";
        /// <summary>
        /// The singular forms take one field name, e.g. string.Format(REQUIRED_FORMAT, "Vendor")
        /// gives "The Vendor is required". The _PLURAL forms take a joined list of names and end
        /// with a period and a space, so several messages can be appended in a row.
        /// </summary>
        public const string REQUIRED_FORMAT = "The {0} is required";
        public const string REQUIRED_FORMAT_PLURAL = "The following fields are required: {0}. ";
        /// <summary>
        /// This matches IsDecimalGreaterThanOrEqualTo0, and the integer pair matches
        /// IsIntGreaterThanOrEqualTo0. Both accept zero, so "0" passes, while "-1" fails both
        /// checks and "1.5" fails only the integer one.
        /// </summary>
        public const string NUMERIC_DECIMAL_FORMAT = "The {0} must be a numeric value greater than or equal to zero";
        public const string NUMERIC_DECIMAL_FORMAT_PLURAL = "The following fields must be a numeric value greater than or equal to zero: {0}. ";
        public const string NUMERIC_INTEGER_FORMAT = "The {0} must be an integer value greater than or equal to zero";
        public const string NUMERIC_INTEGER_FORMAT_PLURAL = "The following fields must be an integer value greater than or equal to zero: {0}. ";
        public const string BEYOND_MAXIMUM_VALUE = "The {0} is beyond the maximum value";
        public const string BEYOND_MAXIMUM_VALUE_PLURAL = "The following fields are beyond the maximum value: {0}. ";
        /// <summary>
        /// Asks only for a number, with no lower bound, unlike the decimal template above.
        /// </summary>
        public const string NUMERIC_DECIMAL_FORMAT_ALLOW_ALL_VALUES = "The {0} must be a numeric value";

        #endregion

        /// <summary>
        /// Caption of the paste error message boxes in SharedFunctions.
        /// </summary>
        public const string MESSAGE_BOX_TITLE = "Maintenance";
        /// <summary>
        /// Starts with a backslash so it can be appended straight to a directory path that has no
        /// trailing separator.
        /// </summary>
        public const string XML_FILE_NAME = "\\MassMaintenance.xml";
        /// <summary>
        /// Static instead of const because Color cannot be a constant. FormatModifiedRows paints
        /// Added or Modified rows with it, and since the field is writable, assigning it changes
        /// the color for every row formatted afterwards.
        /// </summary>
        public static Color MODIFIED_ROW_COLOR = Color.LightBlue;

        public const string PARADIGMPLUS_PARTS_TAB_NAME = "Part Tree Info";

        /// <summary>
        /// In PasteToDataGrid, for a combo column bound to a byte-to-string dictionary, pasted text
        /// equal to the Resell label becomes byte 1 and text equal to the Cut Length label becomes
        /// byte 2. Any other text leaves that cell unchanged.
        /// </summary>
        public const string PART_UNITOFMEASURE_SOURCE_RESELL = "Resell Unit";
        public const string PART_UNITOFMEASURE_SOURCE_CUT_LENGTH = "Cut Length Unit";
    }
}
