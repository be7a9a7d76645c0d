using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TormeVex;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Describes the structure of the tables for a single set of NFRC tables
    /// </summary>
    public class NFRCTableInfo
    {
        /// <summary>
        /// # of and extra codes fields.
        /// </summary>
        public const int EXTRA_CODE_COUNT = 12;

        /// <summary>
        /// This constant should be used to convert from decimal to bigint or from bigint to decimal
        /// </summary>
        public const int DECIMAL_TO_BIGINT_MULTIPLIER = 100000000;

        /// <summary>
        /// GRPID default value.
        /// </summary>
        public const int GRP_ID_DEFAULT_VALUE = 1;

        private IReadOnlyList<NFRCColumnGroup> PrimaryKeyFields { get; set; }

        /// <summary>
        /// List of output fields.
        /// </summary>
        public IReadOnlyList<NFRCColumnGroup> OutputFields { get; set; }

        /// <summary>
        /// NFRCColumnGroup equivalent to CPDManufacturerIdentifier
        /// </summary>
        public NFRCColumnGroup CPDManufacturerIdentifier { get; private set; }

        /// <summary>
        /// NFRCColumnGroup equivalent to CPIAIACode
        /// </summary>
        public NFRCColumnGroup CPDIACode { get; private set; }

        private IReadOnlyList<NFRCColumnGroup> Groups { get; set; }

        /// <summary>
        /// Constructor.
        /// Where text, char or decimal column size is set in/before the creation of the instance, it only applies to the actual release and full table column.
        /// The corresponding local table column size truncates the data and generously assumes each character is double byte on input and local database creation.
        /// </summary>
        public NFRCTableInfo()
        {
            CPDManufacturerIdentifier = new NFRCColumnGroup("CPDManufacturerIdentifier", 0, 0, NFRCDataCategory.PrimaryKey, SqlDbType.Char, 3, this);
            CPDIACode = new NFRCColumnGroup("CPDIACode", 0, 0, NFRCDataCategory.PrimaryKey, SqlDbType.Char, 1, this);
            PrimaryKeyFields = new List<NFRCColumnGroup>()
            {
                CPDManufacturerIdentifier,
                CPDIACode,
                new NFRCColumnGroup("CPDProductLineNumber", 0, 0, NFRCDataCategory.PrimaryKey, SqlDbType.Int, 4, this),
                new NFRCColumnGroup("CPDProductNumber", 0, 0, NFRCDataCategory.PrimaryKey, SqlDbType.Int, 4, this),
                new NFRCColumnGroup("CPDProductIndex", 0, 0, NFRCDataCategory.PrimaryKey, SqlDbType.Int, 4, this),
                new NFRCColumnGroup("GRPID", 0, 0, NFRCDataCategory.PrimaryKey, SqlDbType.Int, 4, this)
            };
            // This is the character width of frame, sash and extra-code columns. Note that
            // GridCode uses EXTRA_CODE_COUNT (12) as its width, not this value.
            const int EXTRA_CODE_SIZE = 15;
            List<NFRCColumnGroup> groups = new List<NFRCColumnGroup>()
            {
                new NFRCColumnGroup("ManufacturerProductCode", 0 , 0, NFRCDataCategory.Metadata, SqlDbType.VarChar, 125, this),
                new NFRCColumnGroup("Pane", 1, 8, NFRCDataCategory.Configuration, SqlDbType.Int, 4, this),
                new NFRCColumnGroup("PaneThickness", 1, 8, NFRCDataCategory.Configuration, SqlDbType.Decimal, 9, this),
                new NFRCColumnGroup("GapWidth", 1, 7, NFRCDataCategory.Configuration, SqlDbType.Decimal, 9, this),
                new NFRCColumnGroup("GapFill", 1, 7, NFRCDataCategory.Configuration, SqlDbType.Char, 3, this),
                new NFRCColumnGroup("GapFillPct", 1, 7, NFRCDataCategory.Configuration, SqlDbType.VarChar, 10, this),
                new NFRCColumnGroup("EmissivitySurface", 1, 16, NFRCDataCategory.Configuration, SqlDbType.Decimal, 9, this),
                new NFRCColumnGroup("TintCode", 0, 0, NFRCDataCategory.Configuration, SqlDbType.Char, 2, this),
                new NFRCColumnGroup("SpacerCode", 0, 0, NFRCDataCategory.Configuration, SqlDbType.Char, 4, this),
                new NFRCColumnGroup("GridCode", 0, 0, NFRCDataCategory.Configuration, SqlDbType.VarChar, EXTRA_CODE_COUNT, this),
                new NFRCColumnGroup("GridSize", 0, 0, NFRCDataCategory.Configuration, SqlDbType.Decimal, 9, this),
                new NFRCColumnGroup("FrameEmissivity", 0, 0, NFRCDataCategory.Configuration, SqlDbType.Decimal, 9, this),
                new NFRCColumnGroup("FrameAbsorptance", 0, 0, NFRCDataCategory.Configuration, SqlDbType.Decimal, 9, this),
                new NFRCColumnGroup("FrameCode", 0, 0, NFRCDataCategory.Configuration, SqlDbType.VarChar, EXTRA_CODE_SIZE, this),
                new NFRCColumnGroup("SashCode", 0, 0, NFRCDataCategory.Configuration, SqlDbType.VarChar, EXTRA_CODE_SIZE, this),
                new NFRCColumnGroup("DoorDescription", 0, 0, NFRCDataCategory.Configuration, SqlDbType.Char, 2, this),
                new NFRCColumnGroup("DoorCoreFill", 0, 0, NFRCDataCategory.Configuration, SqlDbType.Char, 2, this),
                new NFRCColumnGroup("DoorSubstructure", 0, 0, NFRCDataCategory.Configuration, SqlDbType.Char, 2, this),
                new NFRCColumnGroup("DoorSkinMaterial", 0, 0, NFRCDataCategory.Configuration, SqlDbType.Char, 2, this),
                new NFRCColumnGroup("DoorPanelMaterial", 0, 0, NFRCDataCategory.Configuration, SqlDbType.Char, 2, this)
            };
            // This creates ExtraCode1 through ExtraCode12 as single-column groups, so each becomes
            // its own column named by its BaseName.
            for (int i = 1; i <= EXTRA_CODE_COUNT; i++)
            {
                groups.Add(new NFRCColumnGroup("ExtraCode" + i.ToString(), 0, 0, NFRCDataCategory.Configuration, SqlDbType.VarChar, EXTRA_CODE_SIZE, this));
            }
            Groups = groups;

            // These groups come last in the output of GetGroups. Their SqlDbType is the source
            // type, not the type used in the release or full tables.
            OutputFields = new List<NFRCColumnGroup>()
            {
                new NFRCColumnGroup("ExtraFields", 0, 0, NFRCDataCategory.Output, SqlDbType.Xml, int.MaxValue, this),
                new NFRCColumnGroup("CR", 0, 0, NFRCDataCategory.Output, SqlDbType.Int, 4, this),
                new NFRCColumnGroup("UFactor", 0, 0, NFRCDataCategory.Output, SqlDbType.Decimal, 9, this),
                new NFRCColumnGroup("SHGC", 0, 0, NFRCDataCategory.Output, SqlDbType.Decimal, 9, this),
                new NFRCColumnGroup("VT", 0, 0, NFRCDataCategory.Output, SqlDbType.Decimal, 9, this)
            };
        }

        /// <summary>
        /// Retrieve a list of column groups covered existant in this NFRC table
        /// </summary>
        /// <param name="IncludeOutputFields">if true, Output columns should be included in the list</param>
        /// <param name="IncludePrimaryKeys">if true, Primary key columns should be included in the list</param>
        /// <returns>List of Column Groups</returns>
        public IEnumerable<NFRCColumnGroup> GetGroups(bool IncludeOutputFields, bool IncludePrimaryKeys)
        {
            // The yield order is primary keys, then configuration and metadata groups, then
            // outputs. Any callers that build column lists depend on this sequence.
            if (IncludePrimaryKeys)
                foreach (NFRCColumnGroup PK in PrimaryKeyFields)
                    yield return PK;

            foreach (NFRCColumnGroup cg in Groups)
                yield return cg;

            if (IncludeOutputFields)
                foreach (NFRCColumnGroup cg in OutputFields)
                    yield return cg;
        }

        /// <summary>
        /// Get column information for a specified NFRCField
        /// </summary>
        /// <param name="FieldInfo">Enum Mapping of the properties of class NFRCProduct</param>
        /// <returns>Single NFRCColumn instance</returns>
        public NFRCColumn GetColumnInfo(TormeVex.NFRCFields FieldInfo)
        {
            
            NFRCColumn retVal = null;
            // When true, the group name is a prefix of the field name, and the numeric suffix
            // after it selects a column within a multi-column group. For example, "GapWidth3"
            // resolves to group "GapWidth" and index 3.
            bool searchingForGroup = true;
            string groupName;
            string nfrcFieldStr = FieldInfo.ToString();

            #region Get Group
            /*----  CAUTION--------------------------------------
              Ensure that matching strings always come before 
              shorter matching strings. For example, EmissivitySurface
              must be checked before any shorter name it starts with.

              GapFillPct should be placed before GapFill because they
              both will match to GapFill. But GapFillPCT must be checked first.
              -------------------------------------------------*/

            if (nfrcFieldStr.StartsWith("EmissivitySurface"))
                groupName = "EmissivitySurface";

            else if (nfrcFieldStr.StartsWith("GapFillPct"))
                groupName = "GapFillPct";
            else if (nfrcFieldStr.StartsWith("GapFill"))
                groupName = "GapFill";

            else if (nfrcFieldStr.StartsWith("GapWidth"))
                groupName = "GapWidth";
            else if (nfrcFieldStr.StartsWith("PaneThickness"))
                groupName = "PaneThickness";
            else if (nfrcFieldStr.StartsWith("Pane"))
                groupName = "Pane";
            else if (nfrcFieldStr.StartsWith("ExtraCode"))
            {
                // ExtraCode columns are separate groups named ExtraCode1..ExtraCode12, each with
                // one column at index 0. The full field name is therefore the group name, and no
                // suffix is parsed.
                groupName = nfrcFieldStr;
                searchingForGroup = false;
            }
            else 
            {
                searchingForGroup = false;
                switch (FieldInfo)
                {
                    case NFRCFields.ManufacturerProductCode:
                    case NFRCFields.ExtraFields:
                        groupName = nfrcFieldStr;
                        break;
                    case NFRCFields.CPDNumber:
                        throw new Exception("Cannot retrieve column information for CPD Number");
                    case NFRCFields.CPDProductLine:
                        throw new Exception("Cannot retrieve column information for CPD Product Line");
                    case NFRCFields.TintCode:
                    case NFRCFields.SpacerCode:
                    case NFRCFields.GridSize:
                    case NFRCFields.FrameEmissivity:
                    case NFRCFields.FrameAbsorptance:
                    case NFRCFields.FrameCode:
                    case NFRCFields.SashCode:
                    case NFRCFields.DoorDescription:
                    case NFRCFields.DoorCoreFill:
                    case NFRCFields.DoorSubstructure:
                    case NFRCFields.DoorSkinMaterial:
                    case NFRCFields.DoorPanelMaterial:
                    case NFRCFields.CR:
                    case NFRCFields.UFactor:
                    case NFRCFields.SHGC:
                    case NFRCFields.VT:
                    case NFRCFields.GridCode:
                        groupName = nfrcFieldStr;
                        break;
                    default:
                        throw new Exception("Unknown NFRC Field");
                }
            }
            #endregion
            int index = 0;

            if ( searchingForGroup )
                index = int.Parse(nfrcFieldStr.Substring(groupName.Length));

            // The search covers every group, including primary keys and outputs, so key and output
            // fields resolve too. Only the first group whose BaseName matches is used.
            foreach (NFRCColumnGroup ncg in GetGroups(true, true))
            {
                if (ncg.BaseName != groupName)
                    continue;
                // Index 0 means a single-column group, which is created with start and end both at
                // 0, so its only column is taken. If the index is outside a group's range, retVal
                // stays null and the exception below is thrown.
                if (index > 0)
                {
                    foreach (NFRCColumn column in ncg.Columns)
                    {
                        if (column.Index == index)
                        {
                            retVal = column;
                            break;
                        }
                    }
                }
                else
                    retVal = ncg.Columns[0];

                //We found the correct group.  no need to continue looking
                break;
            }
            if (retVal == null)
                throw new Exception("Unable to retrieve column information for " + nfrcFieldStr);
            return retVal;
        }
        
    }
    /// <summary>
    /// Describes a set of columns that share a common name, occur a contiguous number of times (through that name followed by an ascending, consecutive number), and share the same datatype
    /// </summary>
    public class NFRCColumnGroup
    {
        /// <summary>
        /// Determines if this is the ExtraFields column group
        /// </summary>
        public bool IsExtraFields
        {
            get
            {
                return BaseName == "ExtraFields";
            }
        }

        /// <summary>
        /// Determines if this is a primary key column group
        /// </summary>
        public bool IsPrimaryKey
        {
            get
            {
                return DataCategory == NFRCDataCategory.PrimaryKey;
            }
        }

        /// <summary>
        /// Determines if this is an output column group
        /// </summary>
        public bool IsOutputField
        {
            get
            {
                return DataCategory == NFRCDataCategory.Output;
            }
        }

        /// <summary>
        /// Category this column 
        /// </summary>
        public NFRCDataCategory DataCategory { get; private set; }
        /// <summary>
        /// Create an instance, assigning basename, start and end index, datatype, size and parent table.  
        /// Don't set the size of a datatype if it is irrelevant to the datatype, if the start index is greater than the end index, item is zero or less or if the parent isn't set yet
        /// </summary>
        /// <param name="BaseName">Base Name of each column in group. e.g.  If columns are named Pane1, Pane2...Pane8 then use "Pane" for this value</param>
        /// <param name="StartIndex">Start index of this group (e.g.  1 in the above example)</param>
        /// <param name="EndIndex">End index of this group (e.g. 80 in a potential example where columns Cell1, Cell2 ... Cell80 exist for cells in a double-wide block)</param>
        /// <param name="DataCategory">NFRCDataCategory to which this column group belongs </param>
        /// <param name="OriginalType">SqlDataType of the columns in this group.  This is the desired release table data type EXCEPT for the output fields, where the datatype is the source data type to be casted</param>
        /// <param name="OriginalSize">If datatype is Char or VarChar, this value explains the max number of characters</param>
        /// <param name="ParentTable">Instance of NFRCTableInfo describing the top-level table in which this column group exists.</param>
        public NFRCColumnGroup(string BaseName, int StartIndex, int EndIndex, NFRCDataCategory DataCategory, System.Data.SqlDbType OriginalType, int OriginalSize, NFRCTableInfo ParentTable)
        {
            this.BaseName = BaseName;
            List<NFRCColumn> Columns = new List<NFRCColumn>();
            this.Columns = Columns;
            // The range is inclusive on both ends. For example, start 1 and end 8 gives
            // Pane1..Pane8, and 0/0 gives one column at index 0. If the start is greater than the
            // end, the group has no columns, and GetColumnInfo would then throw on Columns[0].
            for (int item = StartIndex; item <= EndIndex; item++)
            {
                Columns.Add(new NFRCColumn(item, this));
            }
            this.DataCategory = DataCategory;
            this.OriginalDataType = OriginalType;

            this.OriginalSize = OriginalSize;
            this.ParentTable = ParentTable;
        }

        /// <summary>
        /// Determines whether or not this column group will have a unique values table (with an integer primary key)
        /// in the main table
        /// </summary>
        public bool HasUniqueValuesTable
        {
            get
            {
                bool retVal = false;

                // Only configuration groups and the text key columns (manufacturer and IA code)
                // get a lookup table. The integer key columns, metadata and outputs keep their raw
                // values.
                if (DataCategory != NFRCDataCategory.Output && DataCategory != NFRCDataCategory.Metadata
                        && BaseName != "CPDProductLineNumber" && BaseName != "CPDProductNumber" 
                        && BaseName != "CPDProductIndex" && BaseName != "GRPID")
                {
                    retVal = true;
                }
                return retVal;
            }
        }

        /// <summary>
        /// Determines if the column group will have a unique values table (with a text primary key)
        /// All columns within the full table that contain text lookup table IDs (e.g. PaneID) instead 
        /// of decimal/int values (e.g. PaneDec) will have a column description.
        /// </summary>
        public bool HasIDInFullTable
        {
            get
            {
                return HasUniqueValuesTable && IsTextField;
            }
        }

        /// <summary>
        /// Determines if the column group has a text datatype
        /// </summary>
        public bool IsTextField
        {
            get
            {
                return OriginalDataType == SqlDbType.VarChar || OriginalDataType == SqlDbType.Char;
            }
        }
        /// <summary>
        /// Instance of class NFRCTableInfo describing the top-level table that includes this column group
        /// </summary>
        public NFRCTableInfo ParentTable { get; private set; }
        /// <summary>
        /// Data type of the source data.  For output columns, this is the source data type that is to be casted as recorded in the table.  This is not the
        /// data type the output columns will ultimately be in the release or full tables.
        /// </summary>
        public SqlDbType OriginalDataType { get; private set; }
        /// <summary>
        /// Maximum number of characters the original type has
        /// </summary>
        public int OriginalSize { get; private set; }
        /// <summary>
        /// BaseName of each column in group. e.g.  If columns are named Pane1, Pane2...Pane8 then use "Pane" for this value
        /// </summary>
        public string BaseName { get; private set; }
        /// <summary>
        /// List of columns in this group
        /// </summary>
        public IReadOnlyList<NFRCColumn> Columns { get; private set; }
        /// <summary>
        /// Retrieves what the original data type SHOULD be in a release or full NFRC table for use in CREATE TABLE statements.
        /// </summary>
        /// <param name="ForLocalDatabase">True if the data type is being retrieved for use in a local, 32-bit database.  It simply adjusts the data types to use a valid 
        /// 32-bit local database data type.  This parameter should be false when building release and full NFRC tables</param>
        /// <returns>data type in the format of "DECIMAL(18,4)" or "VARCHAR(12)"</returns>
        public string GetValueDataType(bool ForLocalDatabase)
        {
            string valueDataType;
            if (ForLocalDatabase)
            {
                // Decimals become INTEGER locally. Values are presumably scaled by
                // DECIMAL_TO_BIGINT_MULTIPLIER, so 0.25 is stored as 25000000. Int columns also
                // become INTEGER.
                if (OriginalDataType == SqlDbType.Decimal || OriginalDataType == SqlDbType.Int)
                    valueDataType = "INTEGER";
                else if (OriginalDataType == SqlDbType.VarChar || OriginalDataType == SqlDbType.Char || this.OriginalDataType == SqlDbType.Xml)
                    valueDataType = "TEXT";
                else
                    throw new Exception("Unexpected type");
            }
            else
            {
                if (OriginalDataType == SqlDbType.Decimal)
                    valueDataType = "DECIMAL(18,8)";
                else if (OriginalDataType == SqlDbType.Xml)
                    valueDataType = "XML";
                else if (OriginalDataType == SqlDbType.Int)
                    valueDataType = "INT";
                else if (OriginalDataType == SqlDbType.Char || OriginalDataType == SqlDbType.VarChar)
                {
                    // Here "Char" with size 3 becomes "CHAR(3)". Enum names are upper-cased to
                    // form the SQL keyword.
                    valueDataType = OriginalDataType.ToString().ToUpper() + "(" + OriginalSize.ToString() + ")";
                }
                else
                    throw new Exception("Unexpected type");
            }

            return valueDataType;
        }

        /// <summary>
        /// Retrieves the actual data type from a SqlDbType/size pair.
        /// </summary>
        /// <param name="DataType">SqlDbType for the column</param>
        /// <param name="Size">Max characters a char/varchar can have.</param>
        /// <returns>The string representation of the actual datatype (e.g.  "VARCHAR(12)").</returns>
        public static string GetDataTypeText(SqlDbType DataType, int Size)
        {
            // Unlike GetValueDataType, types other than decimal and text pass through as their
            // enum name upper-cased, for example "INT" or "XML", with no exception.
            string retVal = DataType.ToString().ToUpper();

            if (DataType == SqlDbType.Decimal)
                retVal += "(18,8)";
            else if (DataType == SqlDbType.Char || DataType == SqlDbType.VarChar)
                retVal += "(" + Size.ToString() + ")";

            return retVal;

        }

    }

    /// <summary>
    /// A column in an NFRC Table
    /// </summary>
    public class NFRCColumn
    {
        /// <summary>
        /// parent "group" of this column
        /// </summary>
        public NFRCColumnGroup ParentGroup { get; private set; }

        /// <summary>
        /// index of this column within its group
        /// </summary>
        public int Index { get; private set; }

        /// <summary>
        /// Create a populated instance.
        /// </summary>
        /// <param name="Index">value to be used in the Index property</param>
        /// <param name="ParentGroup">value to be used in the ParentGroup property</param>
        public NFRCColumn(int Index, NFRCColumnGroup ParentGroup)
        {
            this.Index = Index;
            this.ParentGroup = ParentGroup;
        }

        /// <summary>
        /// Name of the column within the NFRC release or main tables
        /// </summary>
        public string MainTableColumnName
        {
            get
            {
                // Index 0 gives the bare BaseName, as in "GapFill", while positive indexes are
                // appended, as in "GapFill2".
                return ParentGroup.BaseName + (Index <= 0 ? string.Empty : Index.ToString());
            }
        }

        /// <summary>
        /// Certain columns are never included in the main table
        /// </summary>
        public bool NeverIncludedInReleaseTable
        {
            get
            {
                return (ParentGroup.BaseName == "ManufacturerProductCode");
            }
        }

        /// <summary>
        /// Name of the column within the NFRC full table
        /// </summary>
        public string FullTableColumnName
        {
            get
            {
                string columnName;
                // Primary key columns always use the bare BaseName, even if an index were set.
                if (ParentGroup.IsPrimaryKey)
                    columnName = this.ParentGroup.BaseName;
                else
                    columnName = this.MainTableColumnName;
                
                // The suffixes stack in a fixed order. A text configuration column becomes
                // "GapFill2ID", a decimal becomes "GapWidth2Dec", and the output UFactor becomes
                // "OutputUFactorDec".
                if (this.ParentGroup.HasIDInFullTable)
                    columnName += "ID";
                
                if (this.ParentGroup.OriginalDataType == SqlDbType.Decimal)
                    columnName += "Dec";
                
                if (this.ParentGroup.IsOutputField)
                    columnName = "Output" + columnName;
                
                return columnName;
            }
        }
        
    }

    /// <summary>
    /// Class that holds the two result sets needed to map data to be populated into a UniqueValuesTable
    /// (which is stored offline within column members of NFRCColumnGroup)
    /// </summary>
    public class UniqueValuesMapSet
    {
        /// <summary>
        /// Create an empty instance containing no maps
        /// </summary>
        public UniqueValuesMapSet()
        {
            Map = new Dictionary<string, int>();
            ReverseMap = new Dictionary<int, string>();
        }

        /// <summary>
        /// Map from text to integer
        /// </summary>
        public Dictionary<string, int> Map { get; set; }

        /// <summary>
        /// Map from integer to text (the higher level map which both can derive from)
        /// </summary>
        public Dictionary<int, string> ReverseMap { get; set; }
    }

    /// <summary>
    /// Class that allows sorting a list of CPD Product Lines intelligently,
    /// handling edge cases well.  Handles nulls, strings that aren't similarly
    /// formatted, etc.
    /// </summary>
    public class CPDProductLineComparer : System.Collections.Generic.IComparer<string>
    {
        /// <summary>
        /// Compare two strings.  Uses basic string comparsion unless both are
        /// in the format: XX-YY-ZZ, in which case, they're sorted intelligently
        /// </summary>
        /// <param name="x">First string</param>
        /// <param name="y">Second string</param>
        /// <returns>if x is greater than y, positive number; if x is less than y, negative number; 
        /// if x == y, 0</returns>
        public int Compare(string x, string y)
        {
            string[] xParts = null, yParts = null;
            int? xNum = null, yNum = null;
            try
            {
                // Any string that does not split into at least three parts with an integer third
                // part is treated as unformatted. This includes null, which throws on Split and is
                // caught.
                xParts = x.Split('-');
                xNum = int.Parse(xParts[2]);
            }
            catch
            {
                xParts = null;
                xNum = null;
            }

            try
            {
                yParts = y.Split('-');
                yNum = int.Parse(yParts[2]);
            }
            catch
            {
                yParts = null;
                yNum = null;
            }

            // Unformatted strings sort after formatted ones. Two unformatted strings, including
            // nulls, fall back to ordinal-culture string.Compare.
            if (xParts == null)
            {
                if (yParts == null)
                    return string.Compare(x, y);
                else
                    return 1;
            }
            else if( yParts == null)
                return -1;
            else
            {
                int retVal = xParts[0].CompareTo(yParts[0]);
                if (retVal != 0)
                    return retVal;
                retVal = xParts[1].CompareTo(yParts[1]);
                if (retVal != 0)
                    return retVal;

                // The third part is compared numerically, so "A-B-10" sorts after "A-B-9". Any
                // parts beyond the third only affect the final full-string tie-break.
                retVal = xNum.Value.CompareTo(yNum.Value);
                if (retVal != 0)
                    return retVal;

                return x.CompareTo(y);
            }
        }
    }

    public class NFRCGroup2
    {
        public NFRCGroup2() 
            : this(-1, string.Empty, string.Empty) { }

        public NFRCGroup2(string GroupName, string Description)
            : this(-1, GroupName, Description) { }

        /// <summary>
        /// The -1 GroupID marks an unsaved group (see IsNew). This overload leaves ChildNFRCGroups
        /// null and ParentGroupID 0; only the four-argument constructor creates the child list.
        /// </summary>
        public NFRCGroup2(int GroupID, string GroupName, string Description)
        {
            this.GroupID = GroupID;
            this.GroupName = GroupName;
            this.Description = Description;
            this.QandAs = new List<NFRCQandA2>();
        }

        public NFRCGroup2(int GroupID, string GroupName, string Description, int ParentGroupID)
        {
            this.GroupID = GroupID;
            this.GroupName = GroupName;
            this.Description = Description;
            this.ParentGroupID = ParentGroupID;
            ChildNFRCGroups = new List<NFRCGroup2>();
            this.QandAs = new List<NFRCQandA2>();
        }

        public int GroupID { get; set; }
        public string GroupName { get; set; }
        public string Description { get; set; }
        public List<NFRCQandA2> QandAs { get; set; }
        public int ParentGroupID { get; set; }
        public List<NFRCGroup2> ChildNFRCGroups { get; set; }
        public bool IsNew()
        {
            // New NFRC Group criteria is GroupID == -1
            return GroupID == -1;
        }
    }

    public class NFRCQandA2
    {
        private class CacheComparer : IEqualityComparer<NFRCQandA2>
        {
            public bool Equals(NFRCQandA2 x, NFRCQandA2 y)
            {
                // Entries are equal only when all three strings are the same instances. This holds
                // because the constructor interns every string, so equal text means the same
                // reference. Creating instances any other way would break the cache lookup.
                return object.ReferenceEquals(x.Answer, y.Answer) 
                    && object.ReferenceEquals(x.Question, y.Question) 
                    && object.ReferenceEquals(x.QuestionGroup, y.QuestionGroup);
            }

            public int GetHashCode(NFRCQandA2 obj)
            {
                // The hash is taken over the joined text, so it is consistent with reference
                // equality of interned strings. Different splits of the same text, such as
                // "ab"+"c" and "a"+"bc", share a hash but still compare unequal.
                return (obj.QuestionGroup + obj.Question + obj.Answer).GetHashCode();
            }
        }

        /// <summary>
        /// This is a static, process-wide cache that is never cleared and has no locking. Every
        /// distinct entry stays alive for the life of the process.
        /// </summary>
        private static Dictionary<NFRCQandA2, NFRCQandA2> m_oCache = new Dictionary<NFRCQandA2, NFRCQandA2>(new CacheComparer());

        /// <summary>
        /// Factory function to create new NFRCQandA2 objects and ensure that
        /// common objects are not duplicated.  If a given question/answer group
        /// does not exist in the cache, a new NFRCQandA2 object is added to the cache.
        /// If the question/answer group does exist, the object in the cache is returned.
        /// 
        /// For most applications, QuestionGroup and Answer end up being the same values,
        /// so this saves a ton of memory in many cases.
        /// </summary>
        /// <param name="QuestionGroup"></param>
        /// <param name="Question"></param>
        /// <param name="Answer"></param>
        /// <returns></returns>
        public static NFRCQandA2 Create(string QuestionGroup, string Question, string Answer)
        {
            return GetValueForKey(new NFRCQandA2(QuestionGroup, Question, Answer));
        }

        private static NFRCQandA2 GetValueForKey(NFRCQandA2 key)
        {
            NFRCQandA2 retVal;
            // On a miss the new instance becomes the cached one and is returned. On a hit the new
            // instance is discarded, so callers always get the shared object for that text.
            if (!m_oCache.TryGetValue(key, out retVal))
            {
                retVal = key;
                m_oCache.Add(retVal, retVal);
            }

            return retVal;
        }

        private NFRCQandA2(string QuestionGroup, string Question, string Answer)
        {
            // Interning makes equal text share one instance, which is what CacheComparer relies
            // on. string.Intern throws on null, so all three arguments must be non-null.
            this.QuestionGroup = string.Intern(QuestionGroup);
            this.Question = string.Intern(Question);
            this.Answer = string.Intern(Answer);
        }

        public readonly string Question;
        public readonly string QuestionGroup;
        public readonly string Answer;
    }
}
