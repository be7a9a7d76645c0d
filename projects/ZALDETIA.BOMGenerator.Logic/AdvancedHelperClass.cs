/*
 * Handles the database side of the BOM tables for one connection string. Whole lookup tables are
 * cached in DataSets, and the Get and GetAll lookups build objects by filtering those caches in
 * memory. The assigned, range and inherited queries run live SQL, then turn each returned ID into
 * an object through the same cached lookups. A Reload call must fill the caches before any lookup,
 * and rows written since the last reload stay invisible to them. Inserts, updates and deletes go
 * straight to SQL Server. Deletes of base units, assemblies, instructions, parts and routing codes
 * first check for referencing rules.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using ZALDETIA.BOMGenerator.Logic.BaseObjects;
using ZALDETIA.BOMGenerator.Logic.Other;
using WeltaRia;
using TormeVex.Brands;

namespace ZALDETIA.BOMGenerator.Logic
{
    #region Advanced Helper Class

    /// <summary>
    /// Each instance keeps its own caches and settings, so two instances can point at different
    /// databases and hold different snapshots of the same tables. ToSqlId is the only static
    /// member, and it touches no instance state.
    /// </summary>
    public class AdvancedHelperClass
    {


        #region Private Fields

        /// <summary>
        /// Each cache holds the whole result of one SELECT * and stays null until its Reload method
        /// runs. Lookups read Tables[0] directly, so a lookup made before the matching reload
        /// throws NullReferenceException. A reload swaps in a new DataSet; no method here edits a
        /// cached table in place, so writes show up only after the next reload.
        /// </summary>
        private DataSet oBaseUnitDataSet;
        private DataSet oBaseUnitTypesDataSet;
        private DataSet oAssembliesDataSet;
        private DataSet oInstructionsDataSet;
        private DataSet oPartDataSet;
        private DataSet oRoutingCodesDataSet;
        private DataSet oInstructionClassificationsDataSet;
        private DataSet oAssemblyTypesDataSet;
        private DataSet oInstructionTypesDataSet;
        /// <summary>
        /// Carries the connection string used by every query and command here, plus the config
        /// object it was read from. It is built in the constructor, can be replaced through
        /// Settings, and is changed in place by SetBrandInformation.
        /// </summary>
        private HelperClassSettings oSettings;
        private Icon oAppIcon;


        #endregion

        #region Constructors

        /// <summary>
        /// Only the settings are prepared here. No query runs, so every cache is still null until
        /// ReloadAllDataSets or the individual Reload methods are called.
        /// </summary>
        public AdvancedHelperClass(PKToolsConfig toolsConfig)
        {
            oSettings = LoadSettings(toolsConfig);
        }
        #endregion

        #region Master SQL Query Functions

        /// <summary>
        /// The returned connection is not yet open; callers open it and dispose it through a using
        /// block. Several methods below build SqlConnection from the settings string directly
        /// instead, so they keep whatever connect timeout that string already carries.
        /// </summary>
        public SqlConnection GetSQLConnection(string connectionString)
        {
            // The check is case-sensitive. A string already holding "Connection Timeout=30" gains
            // a second entry, and the later value (120) wins.
            if (!connectionString.Contains("connection timeout"))
            {
                // Connection timeout limits only how long opening may take. Query duration is set
                // separately through CommandTimeout.
                connectionString += ";connection timeout=120";
            }
            return new SqlConnection(connectionString);
        }

        /// <summary>
        /// A new connection is opened for each call and disposed on return, so no connection
        /// outlives the query. The returned DataSet is disconnected and stays usable afterwards.
        /// selectString runs exactly as given, so any values in it must already be in SQL form; the
        /// callers below use ToSqlId for IDs.
        /// </summary>
        public DataSet ExecuteSQLQuery(string connectionString, string selectString)
        {
            using (SqlConnection sCon = GetSQLConnection(connectionString))
            {
                // The connection is opened before the adapter uses it, so Fill leaves it open and
                // the using block closes it when the method returns or throws.
                sCon.Open();
                using (SqlDataAdapter sda = new SqlDataAdapter(selectString, sCon))
                {
                    DataSet ds = new DataSet();
                    // The default command timeout is 30 seconds; the full-table loads are given
                    // 120.
                    sda.SelectCommand.CommandTimeout = 120;
                    // Fill puts the first result set into Tables[0], the only table any caller
                    // reads. A batch returning several result sets would add further tables after
                    // it. A SELECT that matches nothing still produces an empty Tables[0].
                    sda.Fill(ds);
                    return ds;
                }
            }
        }

        /// <summary>
        /// Returns the affected-row count from ExecuteNonQuery, summed over every statement when
        /// the text holds several. The Add and Remove methods add it to -1 to get their success
        /// flag. No CommandTimeout is set here, so the ADO.NET default of 30 seconds applies rather
        /// than the 120 used for the SELECTs.
        /// </summary>
        public int ExecuteSQLNonQuery(string connectionString, string commandString)
        {
            using (SqlConnection sCon = GetSQLConnection(connectionString))
            {
                sCon.Open();
                using (SqlCommand command = new SqlCommand(commandString, sCon))
                {
                    return command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Every cached DataSet is replaced. The Get* lookups read only these caches, so changes
        /// written by other users are invisible until a reload.
        /// </summary>
        public void ReloadAllDataSets()
        {
            // Each reload only replaces its own field and none reads another cache, so the order
            // of these calls does not matter for loading. Lookups that cross caches, such as
            // GetAssembly calling GetAssemblyType or GetBaseUnit calling GetBaseUnitTypeFromID,
            // need all of them loaded. A failing query throws, and the caches after it keep their
            // previous contents.
            ReloadBaseUnitDataSet();
            ReloadBaseUnitTypesDataSet();
            ReloadAssembliesDataSet();
            ReloadInstructionsDataSet();
            ReloadPartsDataSet();
            ReloadRoutingCodesDataSet();
            ReloadInstructionClassificationsDataSet();
            ReloadAssemblyTypesDataSet();
            ReloadInstructionTypesDataSet();
        }

        /// <summary>
        /// Objects built earlier from the old cache keep the values copied into them; only lookups
        /// made after this call see the new rows.
        /// </summary>
        public void ReloadBaseUnitDataSet()
        {
            DataSet ds = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT * FROM BOM_ShortDescID");
            oBaseUnitDataSet = ds;
        }

        public void ReloadBaseUnitTypesDataSet()
        {
            DataSet ds = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT * FROM BOM_ShortDescriptionTypes");
            oBaseUnitTypesDataSet = ds;
        }

        public void ReloadAssembliesDataSet()
        {
            DataSet ds = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT * FROM BOM_Assemblies");
            oAssembliesDataSet = ds;
        }

        public void ReloadInstructionsDataSet()
        {
            DataSet ds = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT * FROM BOM_Instructions");
            oInstructionsDataSet = ds;
        }
        /// <summary>
        /// The query result replaces the old DataSet in one assignment, with the same effect as the
        /// two-step form used by the other Reload methods.
        /// </summary>
        public void ReloadPartsDataSet()
        {
            oPartDataSet = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT * FROM BOM_Parts");
        }

        public void ReloadRoutingCodesDataSet()
        {
            DataSet ds = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT * FROM BOM_RoutingCodes");
            oRoutingCodesDataSet = ds;
        }

        public void ReloadInstructionClassificationsDataSet()
        {
            oInstructionClassificationsDataSet = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT * FROM BOM_InstructionClassifications");
        }

        public void ReloadAssemblyTypesDataSet()
        {
            oAssemblyTypesDataSet = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT * FROM BOM_AssemblyTypes");
        }

        public void ReloadInstructionTypesDataSet()
        {
            oInstructionTypesDataSet = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT * FROM BOM_InstructionTypes");
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// The brand is applied to ToolsConfig first, because the connection string read on the
        /// next line is taken from ToolsConfig after that call. If SetBrandInformation throws, the
        /// connection string stays as it was.
        /// </summary>
        public void SetBrandInformation(Brand BrandToUse)
        {
            oSettings.ToolsConfig.SetBrandInformation(BrandToUse);
            // Only the connection string changes. The cached DataSets still hold the previous
            // brand's data until ReloadAllDataSets is called.
            oSettings.ConnectionString = oSettings.ToolsConfig.PPlusConnectionString;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// The starting connection string comes from ParadigmPlusConnectionString, while
        /// SetBrandInformation later reads PPlusConnectionString. The config object itself is kept
        /// so that a later brand switch can reach it through Settings.ToolsConfig.
        /// </summary>
        private HelperClassSettings LoadSettings(PKToolsConfig toolsConfig)
        {
            HelperClassSettings settings = new HelperClassSettings();
            settings.ConnectionString = toolsConfig.ParadigmPlusConnectionString;
            settings.HelpLogo = toolsConfig.HelpLogo;
            settings.ToolsConfig = toolsConfig;
            return settings;
        }

        /// <summary>
        /// A null ID becomes "0", because Convert.ToInt32 returns 0 for a null string instead of
        /// throwing. Every ID concatenated into link-table SQL in this class passes through here.
        /// </summary>
        private static string ToSqlId(string id)
        {
            // Rebuilding the ID from an int means only an optional sign and digits reach
            // concatenated SQL. Example: " 007 " becomes "7". Non-numeric text throws
            // FormatException, and values outside Int32 throw OverflowException.
            return Convert.ToInt32(id, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture);
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Assigning new settings changes the connection string for all later calls but leaves
        /// every cache holding data read through the earlier connection.
        /// </summary>
        public HelperClassSettings Settings
        {
            get { return oSettings; }
            set { oSettings = value; }
        }

        public Icon AppIcon
        {
            get { return this.oAppIcon; }
            set { this.oAppIcon = value; }
        }

        #endregion

        #region Get Information
        /// <summary>
        /// Works in two passes over the same cached table. First the type filter picks rows; then
        /// GetBaseUnit selects each ID again to build the full object. Example: if the 'Mull' type
        /// row has sdt_ID 3, the filter becomes "sd_DescriptionTypeID = 3". Each returned row then
        /// costs one more Select on the same table.
        /// </summary>
        public BaseUnitList GetAllBaseUnitsOfType(BaseUnitTypes SourceBaseUnitType)
        {
            BaseUnitList oBaseUnits = new BaseUnitList();

            DataTable viewTable = oBaseUnitDataSet.Tables[0];
            // If the type name is missing from BOM_ShortDescriptionTypes, the ID is -1 and the
            // filter returns no rows, giving an empty list.
            DataRow[] resultRows = viewTable.Select("sd_DescriptionTypeID = " + GetBaseUnitTypeID(SourceBaseUnitType).ToString());
            for (int i = 0; i < resultRows.Length; i++)
            {
                DataRow aRow = resultRows[i];
                // A unit ID is added once even if it appears in several cached rows.
                if (!(oBaseUnits.Contains(aRow["sd_ID"].ToString())))
                {
                    oBaseUnits.Add(GetBaseUnit(aRow["sd_ID"].ToString()));
                }
            }
            return oBaseUnits;
        }

        public AssemblyList GetAllAssemblies()
        {
            AssemblyList oAssemblies = new AssemblyList();
            // Select with no arguments returns every row of the cached table. Each asm_ID then
            // goes through GetAssembly, which also resolves the assembly type and walks the parent
            // chain. One row can therefore cost several cache lookups, one per parent level.
            DataRow[] resultRows = oAssembliesDataSet.Tables[0].Select();

            foreach (DataRow aRow in resultRows)
            {
                if (!(oAssemblies.Contains(aRow["asm_ID"].ToString())))
                {
                    oAssemblies.Add(GetAssembly(aRow["asm_ID"].ToString()));
                }
            }
            return oAssemblies;
        }

        /// <summary>
        /// No classification filter is applied here, so Assembly, Part and Both instructions all
        /// appear. The two methods below narrow the same cache by classification.
        /// </summary>
        public InstructionList GetAllInstructions()
        {
            InstructionList oInstructions = new InstructionList();
            DataRow[] resultRows = oInstructionsDataSet.Tables[0].Select();

            foreach (DataRow aRow in resultRows)
            {
                if (!(oInstructions.Contains(aRow["inst_ID"].ToString())))
                {
                    oInstructions.Add(GetInstruction(aRow["inst_ID"].ToString()));
                }
            }
            return oInstructions;
        }

        public InstructionList GetAllAssemblyInstructions()
        {
            InstructionList oInstructions = new InstructionList();
            // DataTable filters compare strings using the table's CaseSensitive setting, which is
            // false by default, so this match ignores case. Instructions classified "Both" appear
            // in this list and also in the one from GetAllPartInstructions.
            DataRow[] resultRows = oInstructionsDataSet.Tables[0].Select("inst_Clasification = 'Assembly' OR inst_Clasification = 'Both'");

            foreach (DataRow aRow in resultRows)
            {
                if (!(oInstructions.Contains(aRow["inst_ID"].ToString())))
                {
                    oInstructions.Add(GetInstruction(aRow["inst_ID"].ToString()));
                }
            }
            return oInstructions;
        }

        public InstructionList GetAllPartInstructions()
        {
            InstructionList oInstructions = new InstructionList();
            // Mirrors GetAllAssemblyInstructions, with "Part" in place of "Assembly". A "Both"
            // instruction is returned by each of the two methods.
            DataRow[] resultRows = oInstructionsDataSet.Tables[0].Select("inst_Clasification = 'Part' OR inst_Clasification = 'Both'");

            foreach (DataRow aRow in resultRows)
            {
                if (!(oInstructions.Contains(aRow["inst_ID"].ToString())))
                {
                    oInstructions.Add(GetInstruction(aRow["inst_ID"].ToString()));
                }
            }
            return oInstructions;

        }

        public PartList GetAllParts()
        {
            PartList oParts = new PartList();
            // Each part is rebuilt by GetPart with a second Select on the same table, so a table
            // of n parts costs n further filter evaluations.
            DataRow[] resultRows = oPartDataSet.Tables[0].Select();

            foreach (DataRow aRow in resultRows)
            {
                if (!(oParts.Contains(aRow["prt_ID"].ToString())))
                {
                    oParts.Add(GetPart(aRow["prt_ID"].ToString()));
                }
            }
            return oParts;

        }

        public RoutingCodeList GetAllRoutingCodes()
        {
            RoutingCodeList oRoutingCodes = new RoutingCodeList();
            DataRow[] resultRows = oRoutingCodesDataSet.Tables[0].Select();

            foreach (DataRow aRow in resultRows)
            {
                if (!(oRoutingCodes.Contains(aRow["rc_ID"].ToString())))
                {
                    oRoutingCodes.Add(GetRoutingCode(aRow["rc_ID"].ToString()));
                }
            }
            return oRoutingCodes;
        }

        public string[] GetAllInstructionClassifications()
        {
            ArrayList classificationArray = new ArrayList();
            DataRow[] resultRows = oInstructionClassificationsDataSet.Tables[0].Select();

            foreach (DataRow aRow in resultRows)
            {
                // A NULL classification becomes an empty string through ToString and is kept in
                // the array like any other value.
                classificationArray.Add(aRow["ic_Clasification"].ToString());
            }
            // The order follows the cached table rows. Duplicates are kept.
            return (string[])classificationArray.ToArray(typeof(string));
        }

        public AssemblyTypeList GetAllAssemblyTypes()
        {
            AssemblyTypeList oAssemblyTypes = new AssemblyTypeList();
            // Type IDs are read as strings and passed back through GetAssemblyType, which pastes
            // them into its own filter and so needs them numeric.
            DataRow[] resultRows = oAssemblyTypesDataSet.Tables[0].Select();

            foreach (DataRow aRow in resultRows)
            {
                if (!(oAssemblyTypes.Contains(aRow["at_ID"].ToString())))
                {
                    oAssemblyTypes.Add(GetAssemblyType(aRow["at_ID"].ToString()));
                }
            }
            return oAssemblyTypes;
        }

        public InstructionTypeList GetAllInstructionTypes()
        {
            InstructionTypeList oInstructionTypes = new InstructionTypeList();
            DataRow[] resultRows = oInstructionTypesDataSet.Tables[0].Select();

            foreach (DataRow aRow in resultRows)
            {
                if (!(oInstructionTypes.Contains(aRow["it_ID"].ToString())))
                {
                    oInstructionTypes.Add(GetInstructionType(aRow["it_ID"].ToString()));
                }
            }
            return oInstructionTypes;
        }

        public BaseUnit GetBaseUnit(string ShortDescriptionID)
        {
            BaseUnit oBaseUnit = new BaseUnit();
            // The ID is pasted into a DataTable filter expression, so it must be a numeric string.
            // If no row matches, the returned unit carries only the ID and all other fields stay
            // at their defaults.
            DataRow[] foundRows = oBaseUnitDataSet.Tables[0].Select("sd_ID = " + ShortDescriptionID);
            oBaseUnit.ID = ShortDescriptionID;

            foreach (DataRow aRow in foundRows)
            {
                // If several rows share the ID, each pass of the loop overwrites the fields, so
                // the last matching row wins.
                oBaseUnit.ShortDescription = aRow["sd_ShortDescription"].ToString();
                oBaseUnit.Series = aRow["sd_Series"].ToString();
                oBaseUnit.ProductType = aRow["sd_ProductType"].ToString();
                oBaseUnit.Shape = aRow["sd_Shape"].ToString();
                oBaseUnit.ProductConfiguration = aRow["sd_ProductConfiguration"].ToString();
                oBaseUnit.BaseProductType = aRow["sd_BaseProductType"].ToString();
                oBaseUnit.SubUnitType = aRow["sd_SubUnitType"].ToString();
                // The description type column must be a non-null int; a direct cast of DBNull or
                // another type throws InvalidCastException.
                oBaseUnit.Type = GetBaseUnitTypeFromID((int)aRow["sd_DescriptionTypeID"]);
                // The template ID columns may hold NULL, unlike the description type. They go
                // through GetNullableInt, so a NULL gives an empty int? instead of an exception.
                oBaseUnit.SeriesID = GetNullableInt(aRow, "sd_SeriesID");
                oBaseUnit.ProductTypeID = GetNullableInt(aRow, "sd_ProductTypeID");
                oBaseUnit.ShapeID = GetNullableInt(aRow, "sd_ShapeID");
                oBaseUnit.BaseProductTypeID = GetNullableInt(aRow, "sd_BaseProductTypeID");
                oBaseUnit.ProductConfigurationID = GetNullableInt(aRow, "sd_ProductConfigurationID");
                oBaseUnit.SubUnitTypeID = GetNullableInt(aRow, "sd_SubUnitTypeID");
            }
            return oBaseUnit;
        }

        private int? GetNullableInt(DataRow row, string fieldName)
        {
            object value = row[fieldName];
            // DataRow indexers return DBNull.Value for SQL NULL, never null; both are mapped to an
            // empty int?.
            if (value == null || value == DBNull.Value)
            {
                return null;
            }
            // Convert.ToInt32 accepts other numeric column types, such as smallint or bigint. It
            // throws OverflowException for values outside the Int32 range.
            return Convert.ToInt32(value);
        }

        /// <summary>
        /// A new Assembly is created on every call, so two lookups of the same ID return separate
        /// objects. Setting AssignedStatus or Inherited on one leaves the other unchanged, which
        /// the range and inherited methods rely on.
        /// </summary>
        public BaseObjects.Assembly GetAssembly(string AssemblyID)
        {
            BaseObjects.Assembly assembly = new BaseObjects.Assembly();
            // The ID is pasted into the filter text, so an empty or non-numeric ID makes Select
            // throw. Parent chains must end at a row with no parent or with itself as parent. A
            // loop through two or more rows would keep the recursion below running.
            DataRow[] foundRows = oAssembliesDataSet.Tables[0].Select("asm_ID = " + AssemblyID);
            assembly.ID = AssemblyID;

            foreach (DataRow aRow in foundRows)
            {
                assembly.Name = aRow["asm_Name"].ToString();
                // Convert.ToInt32 throws InvalidCastException on a NULL order, so
                // asm_AssemblyOrder must be filled on every assembly row.
                assembly.Order = Convert.ToInt32(aRow["asm_AssemblyOrder"]);
                // A NULL type column turns into an empty string here. GetAssemblyType would then
                // run the filter "at_ID = ", which Select cannot parse. Every assembly row
                // therefore needs a type ID.
                assembly.AssemblyType = GetAssemblyType(aRow["asm_AssemblyTypeID"].ToString());

                // An empty string here means the parent column is NULL.
                if (aRow["asm_ParentAssemblyID"].ToString().Length > 0)
                {
                    // A row naming itself as parent is skipped, which stops the recursion from
                    // looping forever on that row. Each other parent level costs one more
                    // recursive cache lookup.
                    if (aRow["asm_ID"].ToString() != aRow["asm_ParentAssemblyID"].ToString())
                    {
                        assembly.ParentAssembly = GetAssembly(aRow["asm_ParentAssemblyID"].ToString());
                    }
                }
            }
            return assembly;
        }

        public BaseObjects.Instruction GetInstruction(string InstructionID)
        {
            BaseObjects.Instruction instruction = new BaseObjects.Instruction();
            DataRow[] foundRows = oInstructionsDataSet.Tables[0].Select("inst_ID = " + InstructionID);

            instruction.ID = InstructionID;

            foreach (DataRow aRow in foundRows)
            {
                instruction.Name = aRow["inst_Name"].ToString();
                // inst_InstructionOrder must be non-null; Convert.ToInt32 throws
                // InvalidCastException on DBNull.
                instruction.Order = Convert.ToInt32(aRow["inst_InstructionOrder"]);
                // The classification is copied as stored. GetAssignedAssemblyInstructions and
                // GetAssignedAssemblyPartInstructions compare it with == against "Assembly",
                // "Part" and "Both". That comparison is case-sensitive, unlike the DataTable
                // filters used by GetAllAssemblyInstructions.
                instruction.Clasification = aRow["inst_Clasification"].ToString();
                // An empty string means the type column is NULL. InstructionType then keeps
                // whatever value the Instruction class gives it by default.
                if (aRow["inst_InstructionTypeID"].ToString().Length > 0)
                {
                    instruction.InstructionType = GetInstructionType(aRow["inst_InstructionTypeID"].ToString());
                }
            }
            return instruction;
        }

        public BaseObjects.Part GetPart(string PartID)
        {
            BaseObjects.Part oPart = new BaseObjects.Part();
            DataRow[] foundRows = oPartDataSet.Tables[0].Select("prt_ID = " + PartID);
            oPart.ID = PartID;

            foreach (DataRow aRow in foundRows)
            {
                oPart.Name = aRow["prt_Name"].ToString();
                oPart.Description = aRow["prt_Description"].ToString();
                oPart.Order = Convert.ToInt32(aRow["prt_PartOrder"]);
                oPart.UnitOfMeasure = aRow["prt_UnitOfMeasure"].ToString();
                // LeadTime is kept as text, so a NULL lead time becomes an empty string rather
                // than a missing value.
                oPart.LeadTime = aRow["prt_LeadTime"].ToString();
                // SpecialOrder keeps the Part default when the column is NULL.
                if (aRow["prt_SpecialOrder"] != DBNull.Value)
                {
                    // Convert.ToBoolean accepts a bit column and also integer values; any nonzero
                    // number gives true.
                    oPart.SpecialOrder = Convert.ToBoolean(aRow["prt_SpecialOrder"]);
                }
            }
            return oPart;

        }

        public RoutingCode GetRoutingCode(string routingCodeID)
        {
            BaseObjects.RoutingCode oRoutingCode = new BaseObjects.RoutingCode();
            DataRow[] foundRows = oRoutingCodesDataSet.Tables[0].Select("rc_ID = " + routingCodeID);

            oRoutingCode.ID = routingCodeID;

            foreach (DataRow aRow in foundRows)
            {
                oRoutingCode.Code = aRow["rc_Code"].ToString();
                // rc_Order must be non-null; Convert.ToInt32 throws InvalidCastException on
                // DBNull.
                oRoutingCode.Order = Convert.ToInt32(aRow["rc_Order"]);
            }
            return oRoutingCode;
        }

        public AssemblyType GetAssemblyType(string AssemblyTypeID)
        {
            AssemblyType oAssemblyType = new AssemblyType();
            DataRow[] foundRows = oAssemblyTypesDataSet.Tables[0].Select("at_ID = " + AssemblyTypeID);
            oAssemblyType.ID = AssemblyTypeID;

            foreach (DataRow aRow in foundRows)
            {
                oAssemblyType.Name = aRow["at_Name"].ToString();
                // The enumeration index is narrowed to Int16; values outside -32768..32767 throw
                // OverflowException.
                oAssemblyType.EnumIndex = Convert.ToInt16(aRow["at_EnumerationIndex"]);
            }
            return oAssemblyType;

        }

        public InstructionType GetInstructionType(string InstructionTypeID)
        {
            InstructionType oInstructionType = new InstructionType();
            DataRow[] foundRows = oInstructionTypesDataSet.Tables[0].Select("it_ID = " + InstructionTypeID);
            oInstructionType.ID = InstructionTypeID;

            foreach (DataRow aRow in foundRows)
            {
                oInstructionType.Name = aRow["it_Name"].ToString();
                // Same Int16 narrowing as in GetAssemblyType, with the same overflow rule for
                // it_EnumerationIndex.
                oInstructionType.EnumIndex = Convert.ToInt16(aRow["it_EnumerationIndex"]);
            }
            return oInstructionType;
        }

        public int GetBaseUnitTypeID(BaseUnitTypes SourceType)
        {
            // -1 is returned when no type row has the expected name.
            int retInt = -1;
            DataRow[] foundRows = null;

            switch (SourceType)
            {
                case BaseUnitTypes.Wrapping:
                    foundRows = oBaseUnitTypesDataSet.Tables[0].Select("sdt_Name = 'Wrapping'");
                    break;
                case BaseUnitTypes.Mull:
                    foundRows = oBaseUnitTypesDataSet.Tables[0].Select("sdt_Name = 'Mull'");
                    break;
                case BaseUnitTypes.SeriesTemplate:
                    foundRows = oBaseUnitTypesDataSet.Tables[0].Select("sdt_Name = 'SeriesTemplate'");
                    break;
                case BaseUnitTypes.ProductTypeTemplate:
                    // The enum member ProductTypeTemplate is stored under the name
                    // 'ProductTemplate'. The reverse mapping below must use the same string.
                    foundRows = oBaseUnitTypesDataSet.Tables[0].Select("sdt_Name = 'ProductTemplate'");
                    break;
                case BaseUnitTypes.ShapeTemplate:
                    foundRows = oBaseUnitTypesDataSet.Tables[0].Select("sdt_Name = 'ShapeTemplate'");
                    break;
                case BaseUnitTypes.System:
                    foundRows = oBaseUnitTypesDataSet.Tables[0].Select("sdt_Name = 'System'");
                    break;
                // NotSet and every other unlisted value map to 'Window'.
                default:
                    foundRows = oBaseUnitTypesDataSet.Tables[0].Select("sdt_Name = 'Window'");
                    break;
            }
            if (foundRows.Length > 0)
            {
                // Only the first matching type row is used. The direct cast needs sdt_ID to be a
                // non-null int column; a bigint or smallint column would make it throw
                // InvalidCastException.
                retInt = (int)foundRows[0]["sdt_ID"];
            }

            return retInt;
        }

        public BaseUnitTypes GetBaseUnitTypeFromID(int SourceID)
        {
            // IDs with no type row, or with an unrecognised name, come back as NotSet.
            BaseUnitTypes retVal = BaseUnitTypes.NotSet;
            DataRow[] foundRows = oBaseUnitTypesDataSet.Tables[0].Select("sdt_ID = " + SourceID.ToString());

            if (foundRows.Length > 0)
            {
                // A switch on strings compares ordinally, so the stored names must match exactly,
                // including case. They must also match the names GetBaseUnitTypeID searches for,
                // so that a type survives the round trip from enum to ID and back. Example:
                // ProductTypeTemplate → ID of 'ProductTemplate' → ProductTypeTemplate.
                switch (foundRows[0]["sdt_Name"].ToString())
                {
                    case "Window":
                        retVal = BaseUnitTypes.Window;
                        break;
                    case "Wrapping":
                        retVal = BaseUnitTypes.Wrapping;
                        break;
                    case "Mull":
                        retVal = BaseUnitTypes.Mull;
                        break;
                    case "SeriesTemplate":
                        retVal = BaseUnitTypes.SeriesTemplate;
                        break;
                    case "ProductTemplate":
                        retVal = BaseUnitTypes.ProductTypeTemplate;
                        break;
                    case "ShapeTemplate":
                        retVal = BaseUnitTypes.ShapeTemplate;
                        break;
                    case "System":
                        retVal = BaseUnitTypes.System;
                        break;
                    default:
                        retVal = BaseUnitTypes.NotSet;
                        break;
                }
            }
            return retVal;
        }

        public AssemblyList GetAssignedAssemblies(string ShortDescription)
        {
            AssemblyList Output = new AssemblyList();
            Assembly oAssembly;
            // Runs live SQL against the link table, not the cache, then builds each assembly from
            // the assemblies cache. The ShortDescription argument is used as a base-unit ID and
            // goes through ToSqlId. Duplicate link rows give duplicate entries, because nothing
            // here removes repeats.
            DataSet oSearchResults = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT sd2asm_AssemblyID FROM BOM_ShortDescToAssembly WHERE sd2asm_ShortDescID = " + ToSqlId(ShortDescription) + ";");

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Select())
                {
                    oAssembly = GetAssembly(aRow["sd2asm_AssemblyID"].ToString());
                    Output.Add(oAssembly);
                }
            }
            return Output;
        }

        public InstructionList GetAssignedAssemblyInstructions(string ShortDescription, string AssemblyID)
        {
            InstructionList Output = new InstructionList();
            Instruction oInstruction;
            // A NULL unit or assembly in a link row means the instruction applies to every unit or
            // assembly. Such rows are returned together with the exact matches.
            DataSet oSearchResults = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT sd2ai_InstructionID FROM BOM_ShortDescToAssemblyInstruction WHERE (sd2ai_ShortDescID = " + ToSqlId(ShortDescription) + " OR sd2ai_ShortDescID IS NULL) AND (sd2ai_AssemblyID = " + ToSqlId(AssemblyID) + " OR sd2ai_AssemblyID IS NULL);");

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Select())
                {
                    // Each linked instruction is rebuilt from the cache, so its classification is
                    // the cached one. An instruction reclassified since the last reload is
                    // filtered by its old value.
                    oInstruction = GetInstruction(aRow["sd2ai_InstructionID"].ToString());
                    // Link rows can point at instructions classified for parts only. Those are
                    // dropped here, keeping only "Assembly" and "Both".
                    if ((oInstruction.Clasification == "Assembly") | (oInstruction.Clasification == "Both"))
                    {
                        // An instruction matched by an exact link row and also by a NULL wildcard
                        // row is added once per row, so it can appear twice in the output.
                        Output.Add(oInstruction);
                    }
                }
            }
            return Output;
        }

        public PartList GetAssignedAssemblyParts(string ShortDescription, string AssemblyID)
        {
            PartList Output = new PartList();
            Part oPart;
            // No classification filter applies to parts, so every linked part is returned,
            // including parts linked through rows whose unit or assembly is NULL. A part matched
            // by an exact row and by a wildcard row appears twice.
            DataSet oSearchResults = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT sd2ap_PartID FROM BOM_ShortDescToAssemblyPart WHERE (sd2ap_ShortDescID = " + ToSqlId(ShortDescription) + " OR sd2ap_ShortDescID IS NULL) AND (sd2ap_AssemblyID = " + ToSqlId(AssemblyID) + " OR sd2ap_AssemblyID IS NULL);");

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Select())
                {
                    oPart = GetPart(aRow["sd2ap_PartID"].ToString());
                    Output.Add(oPart);
                }
            }
            return Output;
        }

        public InstructionList GetAssignedAssemblyPartInstructions(string ShortDescription, string AssemblyID, string PartID)
        {
            InstructionList Output = new InstructionList();
            Instruction oInstruction;
            // Each of the three columns matches either the given ID or NULL. Example: unit 5,
            // assembly 2 and part 9 pick up rows (5, 2, 9), (NULL, 2, 9), (5, NULL, NULL) and
            // (NULL, 2, NULL), among other combinations. Only the classification check below then
            // drops instructions.
            DataSet oSearchResults = ExecuteSQLQuery(oSettings.ConnectionString, "SELECT sd2pi_InstructionID FROM BOM_ShortDescToPartInstruction WHERE (sd2pi_ShortDescID = " + ToSqlId(ShortDescription) + " OR sd2pi_ShortDescID IS NULL) AND (sd2pi_AssemblyID = " + ToSqlId(AssemblyID) + " OR sd2pi_AssemblyID IS NULL) AND (sd2pi_PartID = " + ToSqlId(PartID) + " OR sd2pi_PartID IS NULL);");

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Select())
                {
                    oInstruction = GetInstruction(aRow["sd2pi_InstructionID"].ToString());
                    // Only "Part" and "Both" instructions are kept, mirroring the assembly-level
                    // filter.
                    if ((oInstruction.Clasification == "Part") | (oInstruction.Clasification == "Both"))
                    {
                        Output.Add(oInstruction);
                    }
                }
            }
            return Output;
        }
        #endregion

        #region Assigned Built Range Methods

        public AssemblyList GetAssignedAssembliesRange(BaseUnitList SourceBaseUnits)
        {
            AssemblyList returnList = new AssemblyList();
            AssemblyList fullAssignedList = new AssemblyList();
            string selectString = "";
            bool beginning = true;

            // An empty unit list returns an empty list before any SQL runs, so the IN list below
            // always holds at least one ID.
            if (SourceBaseUnits.Count <= 0)
            {
                return returnList;
            }

            // The WHERE clause on the link column drops rows that have no link, so in practice the
            // FULL OUTER JOINs return only linked assemblies.
            selectString += "SELECT asm_ID FROM BOM_ShortDescID FULL OUTER JOIN BOM_ShortDescToAssembly ON (sd2asm_ShortDescID = sd_ID) FULL OUTER JOIN BOM_Assemblies ON (asm_ID = sd2asm_AssemblyID)";

            selectString += " WHERE ";

            if (SourceBaseUnits.Count > 0)
            {
                selectString += "sd2asm_ShortDescID IN(";
                beginning = true;
                // Builds the comma list. Example: units 4, 7 and 9 give "sd2asm_ShortDescID IN(4,
                // 7, 9)". The beginning flag suppresses the comma before the first ID.
                foreach (BaseUnit aBaseUnit in SourceBaseUnits)
                {
                    if (!beginning)
                    {
                        selectString += ", ";
                    }
                    selectString += ToSqlId(aBaseUnit.ID);
                    beginning = false;
                }
                selectString += ")";
            }

            DataSet oSearchResults = ExecuteSQLQuery(oSettings.ConnectionString, selectString);

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                // Each result row adds its own Assembly object, so an assembly linked to three of
                // the units is added three times. GetInstanceCount counts those copies below. The
                // statuses are then set on the entries that GetUniqueList returns, and only those
                // entries are returned.
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    fullAssignedList.Add(GetAssembly(aRow["asm_ID"].ToString()));
                }

                foreach (Assembly anAssembly in fullAssignedList.GetUniqueList())
                {
                    // An assembly is Assigned only when it appears once per selected base unit.
                    // Example: with 3 units selected, an assembly linked to 2 of them counts 2 ≠ 3
                    // and is marked PartialyAssigned.
                    if (fullAssignedList.GetInstanceCount(anAssembly.ID) == SourceBaseUnits.Count)
                    {
                        anAssembly.AssignedStatus = AssignedStates.Assigned;
                    }
                    else
                    {
                        anAssembly.AssignedStatus = AssignedStates.PartialyAssigned;
                    }
                    returnList.Add(anAssembly);
                }
            }
            return returnList;
        }

        public InstructionList GetAssignedAssemblyInstructionsRange(BaseUnitList SourceBaseUnits, AssemblyList SourceAssemblies)
        {
            InstructionList returnList = new InstructionList();
            InstructionList fullAssignedList = new InstructionList();
            string selectString = "";
            bool beginning = true;

            // Either list being empty returns an empty list before any SQL runs, so both IN lists
            // below always hold at least one ID. The | operator evaluates both counts; with plain
            // property reads it gives the same result as ||.
            if ((SourceBaseUnits.Count <= 0) | (SourceAssemblies.Count <= 0))
            {
                return returnList;
            }

            // Only the sd2ai columns are filtered below, so the rows counted per instruction come
            // from its assembly-instruction link rows for the chosen units and assemblies. The
            // join to BOM_ShortDescToAssembly is made on both unit and assembly.
            selectString += "SELECT inst_ID FROM BOM_ShortDescID FULL OUTER JOIN BOM_ShortDescToAssembly ON (sd2asm_ShortDescID = sd_ID) FULL OUTER JOIN BOM_ShortDescToAssemblyInstruction ON (sd2ai_ShortDescID = sd_ID AND sd2ai_AssemblyID = sd2asm_AssemblyID) FULL OUTER JOIN BOM_Instructions ON (inst_ID = sd2ai_InstructionID)";

            selectString += " WHERE ";

            if (SourceBaseUnits.Count > 0)
            {
                selectString += "sd2ai_ShortDescID IN(";
                beginning = true;
                foreach (BaseUnit aBaseUnit in SourceBaseUnits)
                {
                    if (!beginning)
                    {
                        selectString += ", ";
                    }
                    selectString += ToSqlId(aBaseUnit.ID);
                    beginning = false;
                }
                selectString += ")";
            }

            // The unit clause is always present because of the early return, so this AND never
            // opens the WHERE clause.
            if (SourceAssemblies.Count > 0)
            {
                selectString += " AND sd2ai_AssemblyID IN(";
                beginning = true;
                foreach (Assembly anAssembly in SourceAssemblies)
                {
                    if (!beginning)
                    {
                        selectString += ", ";
                    }
                    selectString += ToSqlId(anAssembly.ID);
                    beginning = false;
                }
                selectString += ")";
            }

            DataSet oSearchResults = ExecuteSQLQuery(oSettings.ConnectionString, selectString);

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    // GetInstruction reads the cache, so an instruction linked in the database but
                    // missing from the cache comes back with only its ID set.
                    fullAssignedList.Add(GetInstruction(aRow["inst_ID"].ToString()));
                }

                foreach (Instruction anInstruction in fullAssignedList.GetUniqueList())
                {
                    // Coverage is measured against every unit × assembly pair. Example: 2 units ×
                    // 3 assemblies = 6; an instruction found 6 times is Assigned, and one found 4
                    // times is PartialyAssigned.
                    if (fullAssignedList.GetInstanceCount(anInstruction.ID) == (SourceBaseUnits.Count * SourceAssemblies.Count))
                    {
                        anInstruction.AssignedStatus = AssignedStates.Assigned;
                    }
                    else
                    {
                        anInstruction.AssignedStatus = AssignedStates.PartialyAssigned;
                    }
                    returnList.Add(anInstruction);
                }
            }

            return returnList;
        }

        public PartList GetAssignedAssemblyPartsRange(BaseUnitList SourceBaseUnits, AssemblyList SourceAssemblies)
        {
            PartList returnList = new PartList();
            PartList fullAssignedList = new PartList();
            string selectString = "";
            bool beginning = true;

            if ((SourceBaseUnits.Count <= 0) | (SourceAssemblies.Count <= 0))
            {
                return returnList;
            }

            // Works like the instruction range query, but through BOM_ShortDescToAssemblyPart. It
            // yields one prt_ID row per part link row that matches the chosen units and
            // assemblies.
            selectString += "SELECT prt_ID FROM BOM_ShortDescID FULL OUTER JOIN BOM_ShortDescToAssembly ON (sd2asm_ShortDescID = sd_ID) FULL OUTER JOIN BOM_ShortDescToAssemblyPart ON (sd2ap_ShortDescID = sd_ID AND sd2ap_AssemblyID = sd2asm_AssemblyID) FULL OUTER JOIN BOM_Parts ON (prt_ID = sd2ap_PartID)";

            selectString += " WHERE ";

            if (SourceBaseUnits.Count > 0)
            {
                selectString += "sd2ap_ShortDescID IN(";
                beginning = true;
                foreach (BaseUnit aBaseUnit in SourceBaseUnits)
                {
                    if (!beginning)
                    {
                        selectString += ", ";
                    }
                    selectString += ToSqlId(aBaseUnit.ID);
                    beginning = false;
                }
                selectString += ")";
            }

            if (SourceAssemblies.Count > 0)
            {
                selectString += " AND sd2ap_AssemblyID IN(";
                beginning = true;
                foreach (Assembly anAssembly in SourceAssemblies)
                {
                    if (!beginning)
                    {
                        selectString += ", ";
                    }
                    selectString += ToSqlId(anAssembly.ID);
                    beginning = false;
                }
                selectString += ")";
            }

            DataSet oSearchResults = ExecuteSQLQuery(oSettings.ConnectionString, selectString);

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    fullAssignedList.Add(GetPart(aRow["prt_ID"].ToString()));
                }

                foreach (Part aPart in fullAssignedList.GetUniqueList())
                {
                    // Example: 1 unit × 2 assemblies = 2. A part linked under only one of the two
                    // assemblies counts 1 and is marked PartialyAssigned.
                    if (fullAssignedList.GetInstanceCount(aPart.ID) == (SourceBaseUnits.Count * SourceAssemblies.Count))
                    {
                        aPart.AssignedStatus = AssignedStates.Assigned;
                    }
                    else
                    {
                        aPart.AssignedStatus = AssignedStates.PartialyAssigned;
                    }
                    returnList.Add(aPart);
                }
            }

            return returnList;
        }

        public InstructionList GetAssignedAssemblyPartInstructionsRange(BaseUnitList SourceBaseUnits, AssemblyList SourceAssemblies, PartList SourceParts)
        {
            InstructionList returnList = new InstructionList();
            InstructionList fullAssignedList = new InstructionList();
            string selectString = "";
            bool beginning = true;

            // Parts are not required here. With an empty SourceParts, no part filter is added, and
            // the expected count 2 × 3 × 0 = 0 can never match, so every instruction found is
            // marked PartialyAssigned.
            if ((SourceBaseUnits.Count <= 0) | (SourceAssemblies.Count <= 0))
            {
                return returnList;
            }

            // The join chain runs from units through their assembly links and assembly-part links
            // to the part-instruction links, each joined on the same unit, assembly and part. Only
            // the sd2pi columns are filtered below.
            selectString += "SELECT inst_ID FROM BOM_ShortDescID FULL OUTER JOIN BOM_ShortDescToAssembly ON (sd2asm_ShortDescID = sd_ID) FULL OUTER JOIN BOM_ShortDescToAssemblyPart ON (sd2ap_ShortDescID = sd_ID AND sd2ap_AssemblyID = sd2asm_AssemblyID) FULL OUTER JOIN BOM_ShortDescToPartInstruction ON (sd2pi_ShortDescID = sd_ID AND sd2pi_AssemblyID = sd2asm_AssemblyID AND sd2pi_PartID = sd2ap_PartID) FULL OUTER JOIN BOM_Instructions ON (inst_ID = sd2pi_InstructionID)";

            selectString += " WHERE ";

            if (SourceBaseUnits.Count > 0)
            {
                selectString += "sd2pi_ShortDescID IN(";
                beginning = true;
                foreach (BaseUnit aBaseUnit in SourceBaseUnits)
                {
                    if (!beginning)
                    {
                        selectString += ", ";
                    }
                    selectString += ToSqlId(aBaseUnit.ID);
                    beginning = false;
                }
                selectString += ")";
            }

            if (SourceAssemblies.Count > 0)
            {
                selectString += " AND sd2pi_AssemblyID IN(";
                beginning = true;
                foreach (Assembly anAssembly in SourceAssemblies)
                {
                    if (!beginning)
                    {
                        selectString += ", ";
                    }
                    selectString += ToSqlId(anAssembly.ID);
                    beginning = false;
                }
                selectString += ")";
            }

            // This is the only optional filter. With SourceParts empty, instructions linked under
            // any part of the chosen units and assemblies are included.
            if (SourceParts.Count > 0)
            {
                selectString += " AND sd2pi_PartID IN(";
                beginning = true;
                foreach (Part aPart in SourceParts)
                {
                    if (!beginning)
                    {
                        selectString += ", ";
                    }
                    selectString += ToSqlId(aPart.ID);
                    beginning = false;
                }
                selectString += ")";
            }

            DataSet oSearchResults = ExecuteSQLQuery(oSettings.ConnectionString, selectString);

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    fullAssignedList.Add(GetInstruction(aRow["inst_ID"].ToString()));
                }

                foreach (Instruction anInstruction in fullAssignedList.GetUniqueList())
                {
                    // Example: 2 units × 1 assembly × 2 parts = 4 link rows are needed for
                    // Assigned.
                    if (fullAssignedList.GetInstanceCount(anInstruction.ID) == (SourceBaseUnits.Count * SourceAssemblies.Count * SourceParts.Count))
                    {
                        anInstruction.AssignedStatus = AssignedStates.Assigned;
                    }
                    else
                    {
                        anInstruction.AssignedStatus = AssignedStates.PartialyAssigned;
                    }
                    returnList.Add(anInstruction);
                }
            }

            return returnList;
        }

        public RoutingCodeList GetAssignedRoutingCodesRange(BaseUnitList SourceBaseUnits, AssemblyList SourceAssemblies)
        {
            RoutingCodeList returnList = new RoutingCodeList();
            RoutingCodeList fullAssignedList = new RoutingCodeList();
            string selectString = "";
            bool beginning = true;

            if ((SourceBaseUnits.Count <= 0) | (SourceAssemblies.Count <= 0))
            {
                return returnList;
            }

            // Routing codes link directly to unit and assembly in BOM_AssemblyToRoutingCode. No
            // BOM_ShortDescToAssembly row is required.
            selectString += "SELECT rc_ID FROM BOM_ShortDescID FULL OUTER JOIN BOM_AssemblyToRoutingCode ON (sd2rc_ShortDescID = sd_ID) FULL OUTER JOIN BOM_RoutingCodes ON (rc_ID = sd2rc_RoutingCodeID)";

            selectString += " WHERE ";

            if (SourceBaseUnits.Count > 0)
            {
                selectString += "sd2rc_ShortDescID IN(";
                beginning = true;
                foreach (BaseUnit aBaseUnit in SourceBaseUnits)
                {
                    if (!beginning)
                    {
                        selectString += ", ";
                    }
                    selectString += ToSqlId(aBaseUnit.ID);
                    beginning = false;
                }
                selectString += ")";
            }

            if (SourceAssemblies.Count > 0)
            {
                selectString += " AND sd2rc_AssemblyID IN(";
                beginning = true;
                foreach (Assembly anAssembly in SourceAssemblies)
                {
                    if (!beginning)
                    {
                        selectString += ", ";
                    }
                    selectString += ToSqlId(anAssembly.ID);
                    beginning = false;
                }
                selectString += ")";
            }

            DataSet oSearchResults = ExecuteSQLQuery(oSettings.ConnectionString, selectString);

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    fullAssignedList.Add(GetRoutingCode(aRow["rc_ID"].ToString()));
                }

                foreach (RoutingCode aRoutingCode in fullAssignedList.GetUniqueList())
                {
                    // Example: 3 units × 1 assembly = 3 link rows are needed for Assigned. A
                    // routing code linked to 2 of the units is PartialyAssigned.
                    if (fullAssignedList.GetInstanceCount(aRoutingCode.ID) == (SourceBaseUnits.Count * SourceAssemblies.Count))
                    {
                        aRoutingCode.AssignedStatus = AssignedStates.Assigned;
                    }
                    else
                    {
                        aRoutingCode.AssignedStatus = AssignedStates.PartialyAssigned;
                    }
                    returnList.Add(aRoutingCode);
                }
            }

            return returnList;
        }
        #endregion

        #region Get Inherited/Acquired BOM Information

        /// <summary>
        /// The text is embedded as a subquery by the inherited-assembly, part, instruction and
        /// routing-code lookups. Its parameter names must stay the same as those written by
        /// PopulateBaseUnitParameters.
        /// </summary>
        private string GetInheritedBaseUnitsQuery(bool includeMe)
        {
            // A base-unit row is inherited when each descriptive column is either NULL on that row
            // or equal to the source unit's value, so NULL acts as a wildcard. The description
            // type must always match exactly. An empty source value is sent as NULL by
            // PopulateBaseUnitParameters, and "column = NULL" is never true in SQL, so for that
            // column only rows holding NULL match. If the source Type is NotSet,
            // @descriptionTypeID is NULL and no row matches at all.
            string retVal = "SELECT sd_ID FROM BOM_ShortDescID WHERE (sd_Series IS NULL OR sd_Series = @series) AND (sd_ProductType IS NULL OR sd_ProductType = @productType) AND (sd_Shape IS NULL OR sd_Shape = @shape) AND (sd_ProductConfiguration IS NULL OR sd_ProductConfiguration = @productConfiguration) AND (sd_BaseProductType IS NULL OR sd_BaseProductType = @baseProductType) AND (sd_SubUnitType IS NULL OR sd_SubUnitType = @subUnitType) AND (sd_ShortDescription IS NULL OR sd_ShortDescription = @shortDescription) AND (sd_DescriptionTypeID = @descriptionTypeID)";
            if (!includeMe)
            {
                // This clause needs the @id parameter. PopulateBaseUnitParameters adds @id only
                // when the unit's ID parses to a positive integer. Callers passing includeMe =
                // false must therefore supply a saved unit, or SQL Server rejects the undeclared
                // variable.
                retVal += " AND (sd_ID != @id)";
            }

            return retVal;
        }

        private DataSet GetBaseUnitsDataSet(string selectQuery, BaseUnit sourceBaseUnit)
        {
            DataSet retVal = new DataSet();

            // The connection is built straight from the settings string, so the connect timeout
            // that GetSQLConnection appends is not added here. Only the command timeout below is
            // raised.
            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(selectQuery, sCon))
                {
                    // 120 seconds matches the command timeout used by ExecuteSQLQuery for the
                    // full-table loads.
                    command.CommandTimeout = 120;

                    // Template IDs are left out because the inherited-unit subquery only
                    // references the descriptive columns, @descriptionTypeID and @id.
                    PopulateBaseUnitParameters(sourceBaseUnit, command, false);

                    using (SqlDataAdapter sda = new SqlDataAdapter(command))
                    {
                        sda.Fill(retVal);
                    }
                }
            }

            return retVal;
        }

        /// <summary>
        /// Example of the match: a source unit with Series "A", every other descriptive field
        /// empty, and type Window. It matches rows whose Series is NULL or "A", whose other
        /// descriptive columns are all NULL, and whose description type is the Window ID. With
        /// includeMe false, the unit's own row is dropped.
        /// </summary>
        public BaseUnitList GetInheritedBaseUnits(BaseUnit sourceBaseUnit, bool includeMe)
        {
            BaseUnitList oReturnList = new BaseUnitList();
            string selectString = GetInheritedBaseUnitsQuery(includeMe);
            DataSet oSearchResults = GetBaseUnitsDataSet(selectString, sourceBaseUnit);

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    // GetBaseUnit reads the cache, so a unit saved since the last
                    // ReloadBaseUnitDataSet comes back with only its ID set.
                    BaseUnit SearchResult = GetBaseUnit(aRow["sd_ID"].ToString());
                    if (SearchResult != null)
                    {
                        oReturnList.Add(SearchResult);
                    }
                }
            }

            return oReturnList;
        }

        public AssemblyList GetInheritedAssemblies(BaseUnit sourceBaseUnit, bool includeCurrent)
        {
            AssemblyList oReturnList = new AssemblyList();
            // The subquery shares this command's parameters, so one parameter set serves both the
            // outer query and the inner one.
            string selectString = "SELECT DISTINCT asm_ID FROM BOM_Assemblies INNER JOIN BOM_ShortDescToAssembly ON sd2asm_AssemblyID = asm_ID WHERE sd2asm_ShortDescID IN (" + GetInheritedBaseUnitsQuery(includeCurrent) + ")";
            // DISTINCT returns each assembly once, however many inherited units link it.
            // GetAssignedAssembliesRange, by contrast, counts repeated rows to decide coverage.
            DataSet oSearchResults = GetBaseUnitsDataSet(selectString, sourceBaseUnit);

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    Assembly SearchResult = GetAssembly(aRow["asm_ID"].ToString());
                    if (SearchResult != null)
                    {
                        // Inherited items are always flagged PartialyAssigned and Inherited,
                        // whatever their real coverage. Callers tell them apart from direct
                        // assignments by the Inherited flag.
                        SearchResult.AssignedStatus = AssignedStates.PartialyAssigned;
                        SearchResult.Inherited = true;
                        oReturnList.Add(SearchResult);
                    }
                }
            }

            return oReturnList;
        }

        public InstructionList GetInheritedAssemblyInstructions(BaseUnit sourceBaseUnit, Assembly sourceAssembly, bool includeCurrent)
        {
            InstructionList oReturnList = new InstructionList();
            DataSet oSearchResults = new DataSet();
            // DISTINCT returns each instruction once, however many inherited units or assemblies
            // link it. No coverage count can be taken from the result, which is why every result
            // gets the same fixed status below.
            string selectString = "SELECT DISTINCT inst_ID FROM BOM_Instructions INNER JOIN BOM_ShortDescToAssemblyInstruction ON sd2ai_InstructionID = inst_ID WHERE ";

            // The assembly filter is optional. Without it, instructions assigned under any
            // assembly of an inherited unit are returned. Each optional clause ends in AND so the
            // base-unit IN clause can always follow.
            if (sourceAssembly != null)
            {
                // Example: with sourceAssembly ID 12 the text reads "WHERE sd2ai_AssemblyID =
                // @assemblyId AND sd2ai_ShortDescID IN (...)", and @assemblyId is bound to 12
                // further down.
                selectString += " sd2ai_AssemblyID = @assemblyId AND ";
            }

            selectString += " sd2ai_ShortDescID IN (" + GetInheritedBaseUnitsQuery(includeCurrent) + ")";

            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(selectString, sCon))
                {
                    command.CommandTimeout = 120;

                    PopulateBaseUnitParameters(sourceBaseUnit, command, false);

                    // The parameter is added only when the matching clause was added above. The
                    // two checks must stay in step, or the command carries an undeclared or an
                    // unused parameter.
                    if (sourceAssembly != null)
                    {
                        // Convert.ToInt32 throws FormatException if the assembly ID is not
                        // numeric, before any query runs.
                        command.Parameters.AddWithValue("@assemblyId", Convert.ToInt32(sourceAssembly.ID));
                    }

                    using (SqlDataAdapter sda = new SqlDataAdapter(command))
                    {
                        sda.Fill(oSearchResults);
                    }
                }
            }

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    // GetInstruction builds a new object, so setting Inherited and the status
                    // affects only this list's copy.
                    Instruction SearchResult = GetInstruction(aRow["inst_ID"].ToString());
                    if (SearchResult != null)
                    {
                        SearchResult.AssignedStatus = AssignedStates.PartialyAssigned;
                        SearchResult.Inherited = true;
                        oReturnList.Add(SearchResult);
                    }
                }
            }

            return oReturnList;
        }

        public PartList GetInheritedAssemblyParts(BaseUnit sourceBaseUnit, Assembly sourceAssembly, bool includeCurrent)
        {
            PartList oReturnList = new PartList();
            string selectString = "";
            DataSet oSearchResults = new DataSet();

            selectString = "SELECT DISTINCT prt_ID FROM BOM_Parts INNER JOIN BOM_ShortDescToAssemblyPart ON sd2ap_PartID = prt_ID WHERE ";

            if (sourceAssembly != null)
            {
                // This piece ends in "AND" without a trailing space. The next piece starts with a
                // space, so the words stay separated in the final text.
                selectString += " sd2ap_AssemblyID = @assemblyId AND";
            }

            selectString += " sd2ap_ShortDescID IN (" + GetInheritedBaseUnitsQuery(includeCurrent) + ")";

            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(selectString, sCon))
                {
                    command.CommandTimeout = 120;

                    PopulateBaseUnitParameters(sourceBaseUnit, command, false);

                    if (sourceAssembly != null)
                    {
                        command.Parameters.AddWithValue("@assemblyId", Convert.ToInt32(sourceAssembly.ID));
                    }

                    using (SqlDataAdapter sda = new SqlDataAdapter(command))
                    {
                        sda.Fill(oSearchResults);
                    }
                }
            }

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    Part SearchResult = GetPart(aRow["prt_ID"].ToString());
                    if (SearchResult != null)
                    {
                        SearchResult.AssignedStatus = AssignedStates.PartialyAssigned;
                        SearchResult.Inherited = true;
                        oReturnList.Add(SearchResult);
                    }
                }
            }

            return oReturnList;
        }

        public InstructionList GetInheritedPartInstructions(BaseUnit sourceBaseUnit, Assembly sourceAssembly, Part sourcePart, bool includeCurrent)
        {
            InstructionList oReturnList = new InstructionList();
            string selectString = "";
            DataSet oSearchResults = new DataSet();
            selectString = "SELECT DISTINCT inst_ID FROM BOM_Instructions INNER JOIN BOM_ShortDescToPartInstruction ON sd2pi_InstructionID = inst_ID WHERE ";

            if (sourceAssembly != null)
            {
                selectString += " sd2pi_AssemblyID = @assemblyId AND ";
            }

            // Part and assembly filters are independent. Passing a part without an assembly
            // matches that part's instructions under every assembly.
            if (sourcePart != null)
            {
                // Example: with both an assembly and a part given, the WHERE clause reads the
                // assembly test, then the part test, then the unit subquery, joined by AND in that
                // order.
                selectString += " sd2pi_PartID = @partId AND ";
            }

            selectString += " sd2pi_ShortDescID IN (" + GetInheritedBaseUnitsQuery(includeCurrent) + ")";

            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(selectString, sCon))
                {
                    command.CommandTimeout = 120;

                    PopulateBaseUnitParameters(sourceBaseUnit, command, false);

                    if (sourceAssembly != null)
                    {
                        command.Parameters.AddWithValue("@assemblyId", Convert.ToInt32(sourceAssembly.ID));
                    }

                    if (sourcePart != null)
                    {
                        // Convert.ToInt32 throws FormatException for a non-numeric part ID before
                        // the query runs, as it does for the assembly ID.
                        command.Parameters.AddWithValue("@partId", Convert.ToInt32(sourcePart.ID));
                    }

                    using (SqlDataAdapter sda = new SqlDataAdapter(command))
                    {
                        sda.Fill(oSearchResults);
                    }
                }
            }

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    Instruction SearchResult = GetInstruction(aRow["inst_ID"].ToString());
                    if (SearchResult != null)
                    {
                        SearchResult.AssignedStatus = AssignedStates.PartialyAssigned;
                        SearchResult.Inherited = true;
                        oReturnList.Add(SearchResult);
                    }
                }
            }

            return oReturnList;
        }

        public RoutingCodeList GetInheritedAssemblyRoutingCodes(BaseUnit sourceBaseUnit, Assembly sourceAssembly, bool includeCurrent)
        {
            RoutingCodeList oReturnList = new RoutingCodeList();
            string selectString = "";
            DataSet oSearchResults = new DataSet();
            // Routing codes are looked up through BOM_AssemblyToRoutingCode, the same direct
            // unit-and-assembly link that GetAssignedRoutingCodesRange reads.
            selectString = "SELECT DISTINCT rc_ID FROM BOM_RoutingCodes INNER JOIN BOM_AssemblyToRoutingCode ON sd2rc_RoutingCodeID = rc_ID WHERE ";

            if (sourceAssembly != null)
            {
                selectString += "  sd2rc_AssemblyID = @assemblyId AND ";
            }

            selectString += " sd2rc_ShortDescID IN (" + GetInheritedBaseUnitsQuery(includeCurrent) + ")";

            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(selectString, sCon))
                {
                    command.CommandTimeout = 120;

                    PopulateBaseUnitParameters(sourceBaseUnit, command, false);

                    if (sourceAssembly != null)
                    {
                        command.Parameters.AddWithValue("@assemblyId", Convert.ToInt32(sourceAssembly.ID));
                    }

                    using (SqlDataAdapter sda = new SqlDataAdapter(command))
                    {
                        sda.Fill(oSearchResults);
                    }
                }
            }

            if (HelperRoutines.DataSetHasRecords(oSearchResults))
            {
                foreach (DataRow aRow in oSearchResults.Tables[0].Rows)
                {
                    RoutingCode SearchResult = GetRoutingCode(aRow["rc_ID"].ToString());
                    if (SearchResult != null)
                    {
                        SearchResult.AssignedStatus = AssignedStates.PartialyAssigned;
                        SearchResult.Inherited = true;
                        oReturnList.Add(SearchResult);
                    }
                }
            }

            return oReturnList;
        }
        #endregion

        #region Other Methods
        public BindingList<UnitOfMeasure> GetAllUnitOfMeasure()
        {
            BindingList<UnitOfMeasure> unitList = new BindingList<UnitOfMeasure>();
            // ORDER BY Measurement returns the units sorted by their measurement text, and the
            // BindingList keeps that order.
            string strSQLCommand = "SELECT ID, Measurement, MeasureType, Description, UOMType FROM BOM_UnitOfMeasure ORDER BY Measurement";
            SqlConnection dataConnection = new SqlConnection(oSettings.ConnectionString);
            SqlCommand sqlCommand = new SqlCommand(strSQLCommand, dataConnection);
            sqlCommand.CommandType = CommandType.Text;

            // The connection is never opened here. The adapter opens it for Fill and closes it
            // again afterwards.
            SqlDataAdapter uomAdapter = new SqlDataAdapter(sqlCommand);
            DataSet uomData = new DataSet();
            // The table is named BOM_UnitOfMeasure inside the DataSet, but the code below still
            // reads it by index as Tables[0].
            uomAdapter.Fill(uomData, "BOM_UnitOfMeasure");
            // These checks cover a result with no table or no rows. Both cases give an empty
            // BindingList rather than null.
            if ((uomData.Tables != null) && (uomData.Tables.Count > 0) && (uomData.Tables[0].Rows != null) && (uomData.Tables[0].Rows.Count > 0))
            {
                foreach (DataRow valueRow in uomData.Tables[0].Rows)
                {
                    int dataID;
                    int dataType;
                    int dataUOMType;
                    string dataMeasurement;
                    string dataDescription;

                    // A value that fails to parse leaves the output at 0.
                    int.TryParse(valueRow["ID"].ToString(), out dataID);
                    int.TryParse(valueRow["MeasureType"].ToString(), out dataType);
                    int.TryParse(valueRow["UOMType"].ToString(), out dataUOMType);
                    dataMeasurement = valueRow["Measurement"].ToString();
                    dataDescription = valueRow["Description"].ToString();

                    // UOMType is copied as read, unlike BuildUnitOfMeasureLists, which reads only
                    // type 1 and hard-codes it.
                    unitList.Add(new UnitOfMeasure(dataID, dataMeasurement, dataType, dataDescription, dataUOMType));
                }
            }
            return unitList;
        }

        /// <summary>
        /// SourceBaseUnit and SourceAssembly must not be null. The base unit's Type picks the rule
        /// type, and the assembly ID is always part of the filter. The outer IN returns each
        /// matching rule's Description once, even when several condition rows match it.
        /// </summary>
        public string[] GetAllSimpleRuleComments(BaseUnit SourceBaseUnit, Assembly SourceAssembly, Part SourcePart, Instruction SourceInstruction, RoutingCode SourceRoutingCode, string InheritedList, WeltaRiaEditor.BOMRuleCategories Category)
        {
            var retVal = new System.Collections.Generic.List<string>();

            // InheritedList is pasted into the SQL as written. It must be a non-empty,
            // comma-separated list of numeric base-unit IDs, because "IN ()" is a syntax error.
            // Rules whose condition names no base unit (TargetShortDescID IS NULL) always qualify.
            // The outer "IN (" opened here is closed at the final ")" appended before execution.
            string sqlQueryString = "SELECT Rules.Description FROM Rules WITH (NOLOCK) WHERE Rules.RuleID IN (SELECT Rules.RuleID FROM Rules WITH (NOLOCK) INNER JOIN RuleList WITH (NOLOCK) ON Rules.RuleListID = RuleList.RuleListID INNER JOIN RuleActions_BOM WITH (NOLOCK) ON Rules.RuleID = RuleActions_BOM.RuleID LEFT JOIN RuleConditions_BOM WITH (NOLOCK) ON Rules.RuleID = RuleConditions_BOM.RuleID WHERE RuleList.RuleType = " + ((int)WeltaRiaEditor.BOMHelperFunctions.GetBOMSimpleRuleType(HelperRoutines.GetBOMRuleTargetType(SourceBaseUnit.Type), Category)).ToString() + " AND (RuleConditions_BOM.TargetShortDescID IN (" + InheritedList + ") OR RuleConditions_BOM.TargetShortDescID IS NULL)";

            //RoutingCode
            bool nonAssemblyFound = false;

            // A routing code takes precedence over an instruction. When both are given, only the
            // routing-code target is filtered.
            if (SourceRoutingCode != null)
            {
                // With a routing code given, SourceInstruction is ignored. nonAssemblyFound is set
                // so that the part and assembly filters below also accept NULL targets.
                sqlQueryString += " AND (RuleActions_BOM.TargetRoutingCodeID = " + ToSqlId(SourceRoutingCode.ID) + ")";
                nonAssemblyFound = true;
            }
            //Instructions
            else if (SourceInstruction != null)
            {
                //Add the instruction
                if (SourcePart == null)
                {
                    // Without a part, the instruction is matched as an assembly instruction
                    // through TargetAssmInstrID.
                    sqlQueryString += " AND (RuleActions_BOM.TargetAssmInstrID = " + ToSqlId(SourceInstruction.ID) + ")";
                }
                else
                {
                    // With a part, the same instruction ID is matched against TargetPartInstrID
                    // instead.
                    sqlQueryString += " AND (RuleActions_BOM.TargetPartInstrID = " + ToSqlId(SourceInstruction.ID) + ")";
                }
                nonAssemblyFound = true;
            }

            if (SourcePart != null)
            {
                // we need to make sure that any assembly level or base unit level parts and instructions are included
                sqlQueryString += " AND (RuleActions_BOM.TargetPartID = " + ToSqlId(SourcePart.ID);

                // When a routing code or instruction is also being matched, rules that target no
                // part still apply. Example: an instruction rule with TargetPartID NULL is
                // reported for every part. A bare part query matches only that exact part.
                if (nonAssemblyFound)
                {
                    sqlQueryString += " OR RuleActions_BOM.TargetPartID IS NULL";
                }
                sqlQueryString += ")";
                // Setting the flag after the part clause lets the assembly filter below accept
                // NULL assembly targets whenever a part was given.
                nonAssemblyFound = true;
            }

            // we need to make sure that any base unit level parts and instructions are included
            sqlQueryString += " AND (RuleActions_BOM.TargetAssemblyID = " + ToSqlId(SourceAssembly.ID);

            if (nonAssemblyFound)
            {
                // Example: a bare assembly query, with no part, instruction or routing code,
                // matches only rules targeting that exact assembly. Any narrower query also takes
                // rules whose TargetAssemblyID is NULL.
                sqlQueryString += " OR RuleActions_BOM.TargetAssemblyID IS NULL";
            }
            sqlQueryString += ")";

            // This closes the "Rules.RuleID IN (" opened in the initial query string.
            sqlQueryString += ")";
            // WITH (NOLOCK) reads without taking shared locks, so rows from uncommitted
            // transactions can appear in the result.
            var dataSetResult = ExecuteSQLQuery(Settings.ConnectionString, sqlQueryString);

            // A SELECT that matches nothing still yields an empty Tables[0], so the loop runs zero
            // times and an empty array is returned.
            foreach (DataRow aRow in dataSetResult.Tables[0].Rows)
            {
                retVal.Add(aRow["Description"].ToString());
            }

            return retVal.ToArray();
        }

        /// <summary>
        /// The cached base-unit DataSet is not refreshed here; GetBaseUnit cannot see the new row
        /// until ReloadBaseUnitDataSet runs.
        /// </summary>
        public void AddBaseUnit(BaseUnit sourceBaseUnit, out object scalarReturn)
        {
            // OUTPUT INSERTED.sd_ID returns the new identity from the same statement, so no second
            // query is needed to learn the ID.
            string sqlQueryString = "INSERT INTO [dbo].[BOM_ShortDescID] ([sd_ShortDescription],[sd_Series],[sd_ProductType],[sd_Shape], [sd_ProductConfiguration],[sd_BaseProductType],[sd_DescriptionTypeID],[sd_SubUnitType],sd_SeriesID,sd_ProductTypeID,sd_ShapeID,sd_BaseProductTypeID,sd_ProductConfigurationID,sd_SubUnitTypeID) OUTPUT INSERTED.sd_ID VALUES (@shortDescription, @series, @productType, @shape, @productConfiguration, @baseProductType, @descriptionTypeID, @subUnitType, @seriesID, @productTypeID, @shapeID, @baseProductTypeID, @productConfigurationID, @subUnitTypeID) ";


            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    // An unsaved unit with an empty or zero ID gets no @id, which this statement
                    // does not use. The template IDs are bound because the VALUES list names all
                    // six.
                    PopulateBaseUnitParameters(sourceBaseUnit, command, true);
                    // OUTPUT INSERTED.sd_ID makes ExecuteScalar return the new identity value.
                    scalarReturn = command.ExecuteScalar();
                }
            }
        }

        private void PopulateBaseUnitParameters(BaseUnit sourceBaseUnit, SqlCommand command, bool includeTemplateIDs)
        {
            // parseID is overwritten by TryParse. Its value is only bound when the parse succeeded
            // and gave a positive number.
            int parseID = -1;
            // @id is added only for a positive numeric ID. A new unit (empty or "0" ID) gets no
            // @id, so only queries that do not use it may be run for such a unit.
            if (!String.IsNullOrEmpty(sourceBaseUnit.ID) && int.TryParse(sourceBaseUnit.ID, out parseID) && parseID > 0)
            {
                // Example: ID "42" binds @id = 42. IDs "0", "-3" and "abc" bind nothing.
                command.Parameters.AddWithValue("@id", parseID);
            }

            // Empty and null strings are both stored as NULL. This is what lets a NULL column act
            // as a wildcard in the inherited-unit query.
            if (String.IsNullOrEmpty(sourceBaseUnit.ShortDescription))
            {
                // DBNull.Value is bound so that the parameter exists even when empty. A null value
                // would leave the parameter unsupplied, and SQL Server would reject the command.
                command.Parameters.AddWithValue("@shortDescription", DBNull.Value);
            }
            else
            {
                command.Parameters.AddWithValue("@shortDescription", sourceBaseUnit.ShortDescription);
            }

            if (String.IsNullOrEmpty(sourceBaseUnit.Series))
            {
                command.Parameters.AddWithValue("@series", DBNull.Value);
            }
            else
            {
                command.Parameters.AddWithValue("@series", sourceBaseUnit.Series);
            }

            if (String.IsNullOrEmpty(sourceBaseUnit.ProductType))
            {
                command.Parameters.AddWithValue("@productType", DBNull.Value);
            }
            else
            {
                command.Parameters.AddWithValue("@productType", sourceBaseUnit.ProductType);
            }

            if (String.IsNullOrEmpty(sourceBaseUnit.Shape))
            {
                command.Parameters.AddWithValue("@shape", DBNull.Value);
            }
            else
            {
                command.Parameters.AddWithValue("@shape", sourceBaseUnit.Shape);
            }

            if (String.IsNullOrEmpty(sourceBaseUnit.ProductConfiguration))
            {
                command.Parameters.AddWithValue("@productConfiguration", DBNull.Value);
            }
            else
            {
                command.Parameters.AddWithValue("@productConfiguration", sourceBaseUnit.ProductConfiguration);
            }

            if (String.IsNullOrEmpty(sourceBaseUnit.BaseProductType))
            {
                command.Parameters.AddWithValue("@baseProductType", DBNull.Value);
            }
            else
            {
                command.Parameters.AddWithValue("@baseProductType", sourceBaseUnit.BaseProductType);
            }

            if (String.IsNullOrEmpty(sourceBaseUnit.SubUnitType))
            {
                command.Parameters.AddWithValue("@subUnitType", DBNull.Value);
            }
            else
            {
                command.Parameters.AddWithValue("@subUnitType", sourceBaseUnit.SubUnitType);
            }

            // NotSet is stored as NULL. Any other type whose name is missing from the cache is
            // stored as -1 by GetBaseUnitTypeID.
            if (sourceBaseUnit.Type == BaseUnitTypes.NotSet)
            {
                command.Parameters.AddWithValue("@descriptionTypeID", DBNull.Value);
            }
            else
            {
                // Example: type Mull binds the sdt_ID of the 'Mull' row in the type cache. That
                // cache must be loaded before saving or querying any unit whose type is not
                // NotSet.
                command.Parameters.AddWithValue("@descriptionTypeID", GetBaseUnitTypeID(sourceBaseUnit.Type));
            }

            // The INSERT and UPDATE statements reference these six parameters, so they must pass
            // true. The inherited-unit queries do not, and pass false.
            if (includeTemplateIDs)
            {
                // Example: SeriesID 7 binds 7, and a null SeriesID binds DBNull.Value with the Int
                // type.
                AddNullableIntParameter(command, "@seriesID", sourceBaseUnit.SeriesID);
                AddNullableIntParameter(command, "@productTypeID", sourceBaseUnit.ProductTypeID);
                AddNullableIntParameter(command, "@shapeID", sourceBaseUnit.ShapeID);
                AddNullableIntParameter(command, "@baseProductTypeID", sourceBaseUnit.BaseProductTypeID);
                AddNullableIntParameter(command, "@productConfigurationID", sourceBaseUnit.ProductConfigurationID);
                AddNullableIntParameter(command, "@subUnitTypeID", sourceBaseUnit.SubUnitTypeID);
            }
        }

        private void AddNullableIntParameter(SqlCommand command, string paramName, int? paramValue)
        {
            // The SQL type is fixed to Int so that a DBNull value still has a known type.
            // AddWithValue cannot infer a type from DBNull.
            command.Parameters.Add(paramName, System.Data.SqlDbType.Int).Value = !paramValue.HasValue ? System.DBNull.Value : (object)paramValue.Value;
        }

        /// <summary>
        /// No ID is returned and the assemblies cache is not reloaded. GetAssembly cannot see the
        /// new row until ReloadAssembliesDataSet runs.
        /// </summary>
        public void AddAssembly(BaseObjects.Assembly sourceAssembly)
        {
            string sqlQueryString = "INSERT INTO BOM_Assemblies (asm_Name, asm_AssemblyOrder, asm_AssemblyTypeID, asm_AssemblyTypeEnumIndex, asm_ParentAssemblyID) VALUES (@name, @order, @type, @typeEnumIndex, @parentAssemblyId)";

            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    // Name must not be null. AddWithValue with a null value leaves @name
                    // unsupplied, and the insert fails.
                    command.Parameters.AddWithValue("@name", sourceAssembly.Name);
                    command.Parameters.AddWithValue("@order", sourceAssembly.Order);

                    if (sourceAssembly.AssemblyType != null)
                    {
                        // The type ID must be numeric; Convert.ToInt32 throws otherwise.
                        command.Parameters.AddWithValue("@type", Convert.ToInt32(sourceAssembly.AssemblyType.ID));
                        // The enumeration index is copied onto the assembly row next to the type
                        // ID, so a later change to the type's index does not reach this row.
                        command.Parameters.AddWithValue("@typeEnumIndex", sourceAssembly.AssemblyType.EnumIndex);
                    }
                    else
                    {
                        command.Parameters.AddWithValue("@type", DBNull.Value);
                        command.Parameters.AddWithValue("@typeEnumIndex", DBNull.Value);
                    }

                    if (sourceAssembly.ParentAssembly != null)
                    {
                        // The parent must already have a numeric ID, so a parent has to be saved
                        // before its child.
                        command.Parameters.AddWithValue("@parentAssemblyId", Convert.ToInt32(sourceAssembly.ParentAssembly.ID));
                    }
                    else
                    {
                        command.Parameters.AddWithValue("@parentAssemblyId", DBNull.Value);
                    }

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Name and Clasification must not be null, for the same AddWithValue reason as in
        /// AddAssembly. The new inst_ID comes back through scalarReturn, but the instructions cache
        /// is not reloaded.
        /// </summary>
        public void AddInstruction(Instruction sourceInstruction, out object scalarReturn)
        {
            string sqlQueryString = "INSERT INTO BOM_Instructions (inst_Name, inst_InstructionOrder, inst_Clasification, inst_InstructionTypeID, inst_InstructionTypeEnumIndex)  OUTPUT INSERTED.inst_ID VALUES (@name, @order, @classification, @instructionTypeID, @instructionTypeEnumIndex)";

            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    command.Parameters.AddWithValue("@name", sourceInstruction.Name);
                    command.Parameters.AddWithValue("@order", sourceInstruction.Order);
                    command.Parameters.AddWithValue("@classification", sourceInstruction.Clasification);

                    if (sourceInstruction.InstructionType != null)
                    {
                        command.Parameters.AddWithValue("@instructionTypeID", Convert.ToInt32(sourceInstruction.InstructionType.ID));
                        command.Parameters.AddWithValue("@instructionTypeEnumIndex", sourceInstruction.InstructionType.EnumIndex);
                    }
                    else
                    {
                        command.Parameters.AddWithValue("@instructionTypeID", DBNull.Value);
                        command.Parameters.AddWithValue("@instructionTypeEnumIndex", DBNull.Value);
                    }

                    // ExecuteScalar returns the new inst_ID from the OUTPUT clause.
                    scalarReturn = command.ExecuteScalar();
                }
            }
        }

        /// <summary>
        /// No ID is returned. The new row becomes visible through the next GetAllUnitOfMeasure or
        /// BuildUnitOfMeasureLists call, since units of measure are not cached.
        /// </summary>
        public void AddUnitOfMeasure(string name, int type, string description, int uomType)
        {
            System.Text.StringBuilder sqlCommand = new System.Text.StringBuilder();

            sqlCommand.Append("INSERT INTO BOM_UnitOfMeasure ");
            sqlCommand.Append("(Measurement, MeasureType, Description, UOMType) ");
            sqlCommand.Append("VALUES (@name, @type, @description, @uomType)");

            // This connection goes through GetSQLConnection, so it gets the appended 120-second
            // connect timeout.
            using (SqlConnection sCon = GetSQLConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlCommand.ToString(), sCon))
                {
                    command.Parameters.AddWithValue("@name", name);
                    command.Parameters.AddWithValue("@type", type);
                    command.Parameters.AddWithValue("@description", description);
                    command.Parameters.AddWithValue("@uomType", uomType);

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// No ID is returned and the parts cache is not reloaded. GetPart cannot see the new row
        /// until ReloadPartsDataSet runs.
        /// </summary>
        public void AddPart(Part sourcePart)
        {
            string sqlQueryString = "INSERT INTO BOM_Parts (prt_Name, prt_Description, prt_PartOrder, prt_UnitOfMeasure, prt_LeadTime, prt_SpecialOrder) ";
            sqlQueryString += "VALUES (@name, @description, @partOrder, @unitOfMeasure, @leadTime, @specialOrder)";

            using (SqlConnection sCon = GetSQLConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    command.Parameters.AddWithValue("@name", sourcePart.Name);
                    command.Parameters.AddWithValue("@description", sourcePart.Description);
                    command.Parameters.AddWithValue("@partOrder", sourcePart.Order);
                    command.Parameters.AddWithValue("@unitOfMeasure", sourcePart.UnitOfMeasure);
                    command.Parameters.AddWithValue("@leadTime", sourcePart.LeadTime);
                    // SpecialOrder is a bool and is always written, so this column never receives
                    // NULL from here, although GetPart accepts NULL when reading.
                    command.Parameters.AddWithValue("@specialOrder", sourcePart.SpecialOrder);

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// No ID is returned. ReloadRoutingCodesDataSet must run before GetRoutingCode can see the
        /// new code.
        /// </summary>
        public void AddRoutingCode(RoutingCode sourceRoutingCode)
        {
            string sqlQueryString = "INSERT INTO BOM_RoutingCodes (rc_Code, rc_Order) VALUES ( @code, @order) ";

            using (SqlConnection sCon = GetSQLConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    command.Parameters.AddWithValue("@code", sourceRoutingCode.Code);
                    command.Parameters.AddWithValue("@order", sourceRoutingCode.Order);

                    command.ExecuteNonQuery();
                }
            }
        }

        public bool AddShortDescToAssemblyRelationship(BaseUnit SourceBaseUnit, Assembly SourceAssembly)
        {
            bool returnBool = false;
            int totalAffected = -1;
            // IDs pass through ToSqlId, so a non-numeric unit, assembly or parent ID throws before
            // any SQL runs.
            string sqlQueryString = "INSERT INTO BOM_ShortDescToAssembly ";

            sqlQueryString += "(";
            sqlQueryString += "sd2asm_ShortDescID";
            sqlQueryString += ", sd2asm_AssemblyID";
            // The parent column is written only when a parent exists; otherwise it is left to the
            // table default.
            if (HelperRoutines.ObjectExists(SourceAssembly.ParentAssembly))
            {
                sqlQueryString += ", sd2asm_ParentAssemblyID";
            }
            sqlQueryString += ") ";

            sqlQueryString += "VALUES (";
            sqlQueryString += ToSqlId(SourceBaseUnit.ID);
            sqlQueryString += ", " + ToSqlId(SourceAssembly.ID);
            if (HelperRoutines.ObjectExists(SourceAssembly.ParentAssembly))
            {
                sqlQueryString += ", " + ToSqlId(SourceAssembly.ParentAssembly.ID);
            }
            sqlQueryString += ");";

            // An INSERT ... VALUES either adds one row or throws. One row gives -1 + 1 = 0, so
            // this path returns true.
            if ((totalAffected + ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString)) >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }

            return returnBool;
        }

        public bool AddShortDescToAssemblyPartInstructionRelationship(BaseUnit SourceBaseUnit, Assembly SourceAssembly, Part SourcePart, Instruction SourceInstruction)
        {
            bool returnBool = false;
            int totalAffected = -1;

            // Unlike the range versions, this insert has no NOT EXISTS guard. A repeated
            // combination is either written again or rejected by the table's constraints.
            string sqlQueryString = "INSERT INTO BOM_ShortDescToPartInstruction (sd2pi_ShortDescID, sd2pi_AssemblyID, sd2pi_PartID, sd2pi_InstructionID) VALUES (" + ToSqlId(SourceBaseUnit.ID) + ", " + ToSqlId(SourceAssembly.ID) + ", " + ToSqlId(SourcePart.ID) + ", " + ToSqlId(SourceInstruction.ID) + ");";
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            // One inserted row gives -1 + 1 = 0, so the result is true.
            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }

            return returnBool;
        }

        /// <summary>
        /// All the link inserts are sent in one batch through a single ExecuteSQLNonQuery call.
        /// Both lists must be non-empty: with no combinations the command text stays empty, and
        /// ExecuteNonQuery throws InvalidOperationException.
        /// </summary>
        public bool AddShortDescToAssemblyRelationshipRange(BaseUnitList SourceBaseUnits, AssemblyList SourceAssemblies)
        {
            bool returnBool = false;
            int totalAffected = -1;
            string sqlQueryString = "";
            int currentCount = 0;
            // Caps how many SELECT rows one INSERT statement gathers before a new INSERT is
            // started.
            const int maxInserts = 10;

            // The batch size is base units × assemblies. Example: 4 units and 3 assemblies give 12
            // rows, split 11 + 1 across two INSERT statements.
            foreach (BaseUnit aBaseUnit in SourceBaseUnits)
            {
                foreach (Assembly anAssembly in SourceAssemblies)
                {
                    if (currentCount == 0)
                    {
                        sqlQueryString += "INSERT INTO BOM_ShortDescToAssembly ";

                        sqlQueryString += "(";
                        sqlQueryString += "sd2asm_ShortDescID";
                        sqlQueryString += ", sd2asm_AssemblyID";
                        // The parent column is always listed here. NULL is written for assemblies
                        // without a parent, unlike the single-row insert, which leaves the column
                        // out.
                        sqlQueryString += ", sd2asm_ParentAssemblyID";
                        sqlQueryString += ") ";
                    }
                    if (currentCount != 0)
                    {
                        sqlQueryString += " UNION ALL";
                    }
                    // IDs pass through ToSqlId, so only digits and an optional minus sign reach
                    // the concatenated SQL.
                    sqlQueryString += " SELECT " + ToSqlId(aBaseUnit.ID) + ", " + ToSqlId(anAssembly.ID);

                    if (HelperRoutines.ObjectExists(anAssembly.ParentAssembly))
                    {
                        sqlQueryString += ", " + ToSqlId(anAssembly.ParentAssembly.ID);
                    }
                    else
                    {
                        sqlQueryString += ", NULL";
                    }
                    //Concurrency
                    sqlQueryString += " WHERE NOT EXISTS(SELECT * FROM BOM_ShortDescToAssembly WHERE";
                    // NOT EXISTS checks rows stored before the statement runs, so pairs already in
                    // the table are skipped. The same pair listed twice within one statement is
                    // not caught by this guard.
                    sqlQueryString += " sd2asm_ShortDescID = " + ToSqlId(aBaseUnit.ID) + " AND";
                    sqlQueryString += " sd2asm_AssemblyID = " + ToSqlId(anAssembly.ID);
                    sqlQueryString += ")";

                    // Each statement holds up to maxInserts + 1 SELECTs. The count is tested after
                    // the increment with ">", so with maxInserts = 10 a ";" is written after the
                    // 11th row. Example: 25 combinations give statements of 11, 11 and 3 rows, all
                    // sent in one batch.
                    currentCount++;

                    if (currentCount > maxInserts)
                    {
                        sqlQueryString += ";";
                        currentCount = 0;
                    }
                }
            }
            // The result is the total number of rows inserted across all statements. Example: 12
            // combinations of which 5 already exist insert 7 rows, giving -1 + 7 = 6 and true. If
            // all 12 already exist, the total is 0 and the method returns false.
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }
            return returnBool;
        }

        public bool AddShortDescToAssemblyInstructionRelationshipRange(BaseUnitList SourceBaseUnits, AssemblyList SourceAssemblies, InstructionList SourceInstructions)
        {
            bool returnBool;
            int totalAffected = -1;
            string sqlQueryString = "";
            int currentCount = 0;
            const int maxInserts = 10;

            // Same batching as the assembly range insert, over units × assemblies × instructions.
            // Example: 2 units, 2 assemblies and 3 instructions give 12 rows, split 11 + 1.
            foreach (BaseUnit aBaseUnit in SourceBaseUnits)
            {
                foreach (Assembly anAssembly in SourceAssemblies)
                {
                    foreach (Instruction anInstruction in SourceInstructions)
                    {
                        if (currentCount == 0)
                        {
                            sqlQueryString += "INSERT INTO BOM_ShortDescToAssemblyInstruction ";

                            sqlQueryString += "(";
                            sqlQueryString += "sd2ai_ShortDescID";
                            sqlQueryString += ", sd2ai_AssemblyID";
                            sqlQueryString += ", sd2ai_InstructionID";
                            sqlQueryString += ") ";
                        }
                        if (currentCount != 0)
                        {
                            sqlQueryString += " UNION ALL";
                        }
                        // The guard below matches all three IDs, so a combination is skipped only
                        // when that exact unit, assembly and instruction row is already stored.
                        sqlQueryString += " SELECT " + ToSqlId(aBaseUnit.ID) + ", " + ToSqlId(anAssembly.ID) + ", " + ToSqlId(anInstruction.ID);

                        // concurrency
                        sqlQueryString += " WHERE NOT EXISTS(SELECT * FROM BOM_ShortDescToAssemblyInstruction WHERE";
                        sqlQueryString += " sd2ai_ShortDescID = " + ToSqlId(aBaseUnit.ID) + " AND";
                        sqlQueryString += " sd2ai_AssemblyID = " + ToSqlId(anAssembly.ID) + " AND";
                        sqlQueryString += " sd2ai_InstructionID = " + ToSqlId(anInstruction.ID);
                        sqlQueryString += ")";

                        currentCount++;

                        if (currentCount > maxInserts)
                        {
                            sqlQueryString += ";";
                            currentCount = 0;
                        }
                    }
                }
            }
            // As in the other range inserts, false means no row was inserted, for example because
            // every combination already existed.
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }
            return returnBool;
        }

        public bool AddShortDescToAssemblyPartRelationshipRange(BaseUnitList SourceBaseUnits, AssemblyList SourceAssemblies, PartList SourceParts)
        {
            bool returnBool;
            int totalAffected = -1;
            string sqlQueryString = "";
            int currentCount = 0;
            const int maxInserts = 10;

            // Same scheme for part links. Example: 1 unit, 3 assemblies and 4 parts give 12 rows,
            // in statements of 11 and 1. All three lists must hold entries, or the command text
            // stays empty.
            foreach (BaseUnit aBaseUnit in SourceBaseUnits)
            {
                foreach (Assembly anAssembly in SourceAssemblies)
                {
                    foreach (Part aPart in SourceParts)
                    {
                        if (currentCount == 0)
                        {
                            sqlQueryString += "INSERT INTO BOM_ShortDescToAssemblyPart ";

                            sqlQueryString += "(";
                            sqlQueryString += "sd2ap_ShortDescID";
                            sqlQueryString += ", sd2ap_AssemblyID";
                            sqlQueryString += ", sd2ap_PartID";
                            sqlQueryString += ") ";
                        }
                        if (currentCount != 0)
                        {
                            sqlQueryString += " UNION ALL";
                        }
                        sqlQueryString += " SELECT " + ToSqlId(aBaseUnit.ID) + ", " + ToSqlId(anAssembly.ID) + ", " + ToSqlId(aPart.ID);

                        // concurrency
                        sqlQueryString += " WHERE NOT EXISTS(SELECT * FROM BOM_ShortDescToAssemblyPart WHERE";
                        sqlQueryString += " sd2ap_ShortDescID = " + ToSqlId(aBaseUnit.ID) + " AND";
                        sqlQueryString += " sd2ap_AssemblyID = " + ToSqlId(anAssembly.ID) + " AND";
                        sqlQueryString += " sd2ap_PartID = " + ToSqlId(aPart.ID);
                        sqlQueryString += ")";

                        currentCount++;

                        if (currentCount > maxInserts)
                        {
                            sqlQueryString += ";";
                            currentCount = 0;
                        }
                    }
                }
            }
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }
            return returnBool;
        }

        public bool AddShortDescToAssemblyPartInstructionRelationshipRange(BaseUnitList SourceBaseUnits, AssemblyList SourceAssemblies, PartList SourceParts, InstructionList SourceInstructions)
        {
            bool returnBool;
            int totalAffected = -1;
            string sqlQueryString = "";
            int currentCount = 0;
            const int maxInserts = 10;

            // Four nested loops give units × assemblies × parts × instructions rows. Example: 2 ×
            // 1 × 2 × 3 = 12 rows, sent as statements of 11 and 1.
            foreach (BaseUnit aBaseUnit in SourceBaseUnits)
            {
                foreach (Assembly anAssembly in SourceAssemblies)
                {
                    foreach (Part aPart in SourceParts)
                    {
                        foreach (Instruction anInstruction in SourceInstructions)
                        {
                            if (currentCount == 0)
                            {
                                sqlQueryString += "INSERT INTO BOM_ShortDescToPartInstruction ";

                                sqlQueryString += "(";
                                sqlQueryString += "sd2pi_ShortDescID";
                                sqlQueryString += ", sd2pi_AssemblyID";
                                sqlQueryString += ", sd2pi_PartID";
                                sqlQueryString += ", sd2pi_InstructionID";
                                sqlQueryString += ") ";
                            }
                            if (currentCount != 0)
                            {
                                sqlQueryString += " UNION ALL";
                            }
                            // Each ID is converted by ToSqlId twice per row, once for the values
                            // and once for the guard below. A non-numeric ID therefore throws
                            // before any SQL is sent.
                            sqlQueryString += " SELECT " + ToSqlId(aBaseUnit.ID) + ", " + ToSqlId(anAssembly.ID) + ", " + ToSqlId(aPart.ID) + ", " + ToSqlId(anInstruction.ID);

                            //Concurrency
                            sqlQueryString += " WHERE NOT EXISTS(SELECT * FROM BOM_ShortDescToPartInstruction WHERE";
                            sqlQueryString += " sd2pi_ShortDescID = " + ToSqlId(aBaseUnit.ID) + " AND";
                            sqlQueryString += " sd2pi_AssemblyID = " + ToSqlId(anAssembly.ID) + " AND";
                            sqlQueryString += " sd2pi_PartID = " + ToSqlId(aPart.ID) + " AND";
                            sqlQueryString += " sd2pi_InstructionID = " + ToSqlId(anInstruction.ID);
                            sqlQueryString += ")";

                            currentCount++;

                            if (currentCount > maxInserts)
                            {
                                sqlQueryString += ";";
                                currentCount = 0;
                            }
                        }
                    }
                }
            }
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }
            return returnBool;
        }

        public bool AddShortDescToRoutingCodeRelationshipRange(BaseUnitList SourceBaseUnits, AssemblyList SourceAssemblies, RoutingCodeList SourceRoutingCodes)
        {
            bool returnBool;
            int totalAffected = -1;
            string sqlQueryString = "";
            int currentCount = 0;
            const int maxInserts = 10;

            // Routing-code links are stored per unit and assembly in BOM_AssemblyToRoutingCode,
            // the table that the routing-code range and inherited queries read.
            foreach (BaseUnit aBaseUnit in SourceBaseUnits)
            {
                foreach (Assembly anAssembly in SourceAssemblies)
                {
                    foreach (RoutingCode aRoutingCode in SourceRoutingCodes)
                    {
                        if (currentCount == 0)
                        {
                            sqlQueryString += "INSERT INTO BOM_AssemblyToRoutingCode ";

                            sqlQueryString += "(";
                            sqlQueryString += "sd2rc_ShortDescID";
                            sqlQueryString += ", sd2rc_AssemblyID";
                            sqlQueryString += ", sd2rc_RoutingCodeID";
                            sqlQueryString += ") ";
                        }
                        if (currentCount != 0)
                        {
                            sqlQueryString += " UNION ALL";
                        }
                        sqlQueryString += " SELECT " + ToSqlId(aBaseUnit.ID) + ", " + ToSqlId(anAssembly.ID) + ", " + ToSqlId(aRoutingCode.ID);

                        //Add the primary key does not exist query for safer updating
                        sqlQueryString += " WHERE NOT EXISTS(SELECT * FROM BOM_AssemblyToRoutingCode WHERE";
                        // The guard matches all three IDs, so the same routing code can be linked
                        // to one unit under several assemblies.
                        sqlQueryString += " sd2rc_ShortDescID = " + ToSqlId(aBaseUnit.ID) + " AND";
                        sqlQueryString += " sd2rc_AssemblyID = " + ToSqlId(anAssembly.ID) + " AND";
                        sqlQueryString += " sd2rc_RoutingCodeID = " + ToSqlId(aRoutingCode.ID);
                        sqlQueryString += ")";

                        currentCount++;

                        if (currentCount > maxInserts)
                        {
                            sqlQueryString += ";";
                            currentCount = 0;
                        }
                    }
                }
            }
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }
            return returnBool;
        }

        /// <summary>
        /// Returns true when at least one rule was collected, after showing those rules in a modal
        /// dialog, and false when none were. The Remove methods treat true as in use and skip their
        /// delete.
        /// </summary>
        private bool IsInUseByRule(int SourceID, WeltaRiaEditor.BOMRuleAction.BOMRecordTypes ruleType)
        {
            var simpleRuleInfo = new List<WeltaRiaEditor.SimpleRuleLimitedInfo>();
            // One connection serves both stored procedures, which run one after the other on it.
            using (SqlConnection sCon = GetSQLConnection(Settings.ConnectionString))
            {
                sCon.Open();

                var ruleIds = new List<int>();
                using (var idCommand = new SqlCommand("IsInUseByRule", sCon))
                {
                    idCommand.CommandType = CommandType.StoredProcedure;
                    // @SourceID carries the record's numeric ID, which the calling Remove method
                    // parses from its string ID.
                    idCommand.Parameters.Add(new SqlParameter("@SourceID", SourceID));
                    idCommand.Parameters.Add(new SqlParameter("@RecordType", ruleType));

                    using (var reader = idCommand.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // All IDs are collected, and the reader is closed, before the second
                            // command runs. A connection without MARS cannot have two open
                            // readers.
                            ruleIds.Add(Convert.ToInt32(reader["ID"]));
                        }
                    }
                }

                // The info procedure is called once per collected ID, each call a separate round
                // trip on the same connection.
                using (var infoCommand = new SqlCommand("GetRuleInfoForInUseBy", sCon))
                {
                    infoCommand.CommandType = CommandType.StoredProcedure;
                    var parameter = infoCommand.Parameters.Add("@RuleID", SqlDbType.Int);
                    // This set keeps one entry per rule when the first procedure returns the same
                    // rule ID more than once.
                    var tempIds = new HashSet<int>();
                    foreach (var id in ruleIds)
                    {
                        parameter.Value = id;
                        // The same command and parameter object are reused for each ID. Only the
                        // first row of each result is read.
                        using (var reader = infoCommand.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                // The cast needs the procedure to return ID as a non-null int.
                                // Type, Description and PrimaryTarget are cast directly as well,
                                // so they must also be non-null.
                                int ruleId = (int)reader["ID"];
                                if (!tempIds.Contains(ruleId))
                                {
                                    // The description is cut at the first " for ". Every
                                    // description returned by GetRuleInfoForInUseBy must contain
                                    // that text; otherwise IndexOf gives -1 and Substring throws
                                    // ArgumentOutOfRangeException.
                                    simpleRuleInfo.Add(new WeltaRiaEditor.SimpleRuleLimitedInfo(
                                        ruleId,
                                        (WeltaRiaEditor.SimpleRuleTypes)(int)reader["Type"],
                                        ((string)reader["Description"]).Substring(0, ((string)reader["Description"]).IndexOf(" for ")),
                                        (string)reader["PrimaryTarget"]));
                                    // Example: if the first procedure returns rule 7 twice, the
                                    // second lookup of 7 finds it in tempIds and adds nothing.
                                    tempIds.Add(ruleId);
                                }
                            }
                        }
                    }
                }
            }

            // Just in case we couldn't grab any descriptions, we should bail
            if (simpleRuleInfo.Count > 0)
            {
                // ShowDialog blocks until the form is closed, so the calling delete waits on the
                // user. The using block disposes the form afterwards.
                using (ZALDETIA.BOMGenerator.Logic.UI_Elements.FormDisplayRules displayRules = new ZALDETIA.BOMGenerator.Logic.UI_Elements.FormDisplayRules(simpleRuleInfo))
                {
                    displayRules.ShowDialog();
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns false in three cases: the unit is null, it is used by a rule after the dialog
        /// has been shown, or no row was deleted.
        /// </summary>
        public bool RemoveBaseUnit(BaseUnit SourceBaseUnit)
        {
            int totalAffected = -1;
            // ID must be a numeric string; Int32.Parse throws otherwise. A null unit returns false
            // without touching the database.
            if (SourceBaseUnit != null && !IsInUseByRule(Int32.Parse(SourceBaseUnit.ID), WeltaRiaEditor.BOMRuleAction.BOMRecordTypes.BaseUnit))
            {
                // The ID was parsed as an int just above, so a non-numeric ID throws before this
                // text is built.
                string sqlQueryString = "DELETE FROM BOM_ShortDescID WHERE sd_ID = " + SourceBaseUnit.ID + ";";
                totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);
                // Only the base-unit cache is refreshed after a delete. The other Remove methods
                // leave their cached DataSets holding the deleted row until a Reload call.
                ReloadBaseUnitDataSet();
                // ExecuteNonQuery returns the number of rows deleted. With the -1 start, deleting
                // one row gives 0 (true) and deleting none gives -1 (false).
                return totalAffected >= 0;
            }

            return false;
        }

        public bool RemoveAssembly(Assembly SourceAssembly)
        {
            // Int32.Parse throws FormatException for a non-numeric ID and ArgumentNullException
            // for a null one, before the rule check runs. Unlike RemoveBaseUnit, a null assembly
            // throws NullReferenceException.
            if (!IsInUseByRule(Int32.Parse(SourceAssembly.ID), WeltaRiaEditor.BOMRuleAction.BOMRecordTypes.Assembly))
            {
                int totalAffected = -1;
                string sqlQueryString = "DELETE FROM BOM_Assemblies WHERE asm_ID = " + SourceAssembly.ID + ";";
                // The same arithmetic applies: -1 + 1 = 0 gives true, -1 + 0 = -1 gives false.
                return (totalAffected + ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString)) >= 0;
            }

            return false;
        }

        public bool CheckForInstructionReferences(Instruction SourceInstruction)
        {
            // When referencing rules exist, they are shown in the dialog as a side effect, and
            // true is returned. Nothing is deleted either way.
            return IsInUseByRule(Int32.Parse(SourceInstruction.ID), WeltaRiaEditor.BOMRuleAction.BOMRecordTypes.Instruction);
        }

        public bool RemoveInstruction(Instruction SourceInstruction)
        {
            if (!IsInUseByRule(Int32.Parse(SourceInstruction.ID), WeltaRiaEditor.BOMRuleAction.BOMRecordTypes.Instruction))
            {
                int totalAffected = -1;
                string sqlQueryString = "DELETE FROM BOM_Instructions WHERE inst_ID = " + SourceInstruction.ID + ";";
                return (totalAffected + ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString)) >= 0;
            }

            return false;
        }

        /// <summary>
        /// The list must hold at least one entry; only the first entry's InstructionID is used, and
        /// every mapping of that instruction is deleted.
        /// </summary>
        public bool RemoveInstructionToUnitOfMeasure(BindingList<BaseObjects.InstructToUOM> oUOMList)
        {
            bool retVal = false;
            int totalAffected = -1;
            // Example: a list whose first entry has InstructionID 12 deletes every mapping of
            // instruction 12. Three rows deleted give -1 + 3 = 2 and true; none deleted gives -1
            // and false.
            string sqlQueryString = "DELETE FROM BOM_InstructionToUnitOfMeasure WHERE InstID = " + oUOMList[0].InstructionID.ToString() + ";";
            if (totalAffected + ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString) >= 0)
            {
                retVal = true;
            }
            return retVal;
        }

        public bool RemoveUnitOfMeasure(UnitOfMeasure oUOM)
        {
            bool retVal = false;
            int totalAffected = -1;
            // No rule check is made for units of measure, so the delete runs directly. The result
            // is true only when a row with that ID existed.
            string sqlQueryString = "DELETE FROM BOM_UnitOfMeasure WHERE ID = " + oUOM.ID.ToString() + ";";
            if (totalAffected + ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString) >= 0)
            {
                retVal = true;
            }
            return retVal;
        }

        public bool RemovePart(Part SourcePart)
        {
            // Same flow as RemoveAssembly: rule check, then delete by ID, with true only when a
            // row was removed.
            if (!IsInUseByRule(Int32.Parse(SourcePart.ID), WeltaRiaEditor.BOMRuleAction.BOMRecordTypes.Part))
            {
                int totalAffected = -1;
                string sqlQueryString = "DELETE FROM BOM_Parts WHERE prt_ID = " + SourcePart.ID + ";";
                return (totalAffected + ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString)) >= 0;
            }

            return false;
        }

        public bool RemoveRoutingCode(RoutingCode SourceRoutingCode)
        {
            if (!IsInUseByRule(Int32.Parse(SourceRoutingCode.ID), WeltaRiaEditor.BOMRuleAction.BOMRecordTypes.RoutingCode))
            {
                int totalAffected = -1;
                string sqlQueryString = "DELETE FROM BOM_RoutingCodes WHERE rc_ID = " + SourceRoutingCode.ID + ";";
                return (totalAffected + ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString)) >= 0;
            }

            return false;
        }

        public bool RemoveShortDescToAssemblyRelationship(BaseUnit SourceBaseUnit, Assembly SourceAssembly)
        {
            bool returnBool = false;
            int totalAffected = -1;
            // Only the unit-to-assembly link is deleted. The unit's instruction, part and
            // routing-code links for that assembly, kept in the other link tables, are not touched
            // here.
            string sqlQueryString = "DELETE FROM BOM_ShortDescToAssembly WHERE sd2asm_ShortDescID = " + ToSqlId(SourceBaseUnit.ID) + " AND sd2asm_AssemblyID = " + ToSqlId(SourceAssembly.ID) + ";";
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }

            return returnBool;
        }

        public bool RemoveShortDescToAssemblyInstructionRelationship(BaseUnit SourceBaseUnit, Assembly SourceAssembly, Instruction SourceInstruction)
        {
            bool returnBool = false;
            int totalAffected = -1;
            // True only when that exact unit, assembly and instruction link existed and was
            // deleted.
            string sqlQueryString = "DELETE FROM BOM_ShortDescToAssemblyInstruction WHERE sd2ai_ShortDescID = " + ToSqlId(SourceBaseUnit.ID) + " AND sd2ai_AssemblyID = " + ToSqlId(SourceAssembly.ID) + " AND sd2ai_InstructionID = " + ToSqlId(SourceInstruction.ID) + ";";
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }

            return returnBool;
        }

        public bool RemoveShortDescToAssemblyPartRelationship(BaseUnit SourceBaseUnit, Assembly SourceAssembly, Part SourcePart)
        {
            bool returnBool = false;
            int totalAffected = -1;
            string sqlQueryString = "DELETE FROM BOM_ShortDescToAssemblyPart WHERE sd2ap_ShortDescID = " + ToSqlId(SourceBaseUnit.ID) + " AND sd2ap_AssemblyID = " + ToSqlId(SourceAssembly.ID) + " AND sd2ap_PartID = " + ToSqlId(SourcePart.ID) + ";";
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }

            return returnBool;
        }

        public bool RemoveShortDescToAssemblyPartInstructionRelationship(BaseUnit SourceBaseUnit, Assembly SourceAssembly, Part SourcePart, Instruction SourceInstruction)
        {
            bool returnBool = false;
            int totalAffected = -1;
            string sqlQueryString = "DELETE FROM BOM_ShortDescToPartInstruction WHERE sd2pi_ShortDescID = " + ToSqlId(SourceBaseUnit.ID) + " AND sd2pi_AssemblyID = " + ToSqlId(SourceAssembly.ID) + " AND sd2pi_PartID = " + ToSqlId(SourcePart.ID) + " AND sd2pi_InstructionID = " + ToSqlId(SourceInstruction.ID) + ";";
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }

            return returnBool;
        }

        public bool RemoveShortDescToRoutingCodeRelationship(BaseUnit SourceBaseUnit, Assembly SourceAssembly, RoutingCode SourceRoutingCode)
        {
            bool returnBool = false;
            int totalAffected = -1;
            // The routing-code link is matched on all three IDs, so links of the same code under
            // the unit's other assemblies remain.
            string sqlQueryString = "DELETE FROM BOM_AssemblyToRoutingCode WHERE sd2rc_ShortDescID = " + ToSqlId(SourceBaseUnit.ID) + " AND sd2rc_AssemblyID = " + ToSqlId(SourceAssembly.ID) + " AND sd2rc_RoutingCodeID = " + ToSqlId(SourceRoutingCode.ID) + ";";
            totalAffected += ExecuteSQLNonQuery(oSettings.ConnectionString, sqlQueryString);

            if (totalAffected >= 0)
            {
                returnBool = true;
            }
            else
            {
                returnBool = false;
            }

            return returnBool;
        }

        public void UpdateBaseUnit(BaseUnit sourceBaseUnit)
        {
            string sqlQueryString = "UPDATE [dbo].[BOM_ShortDescID] SET[sd_ShortDescription] = @shortDescription ,[sd_Series] = @series ,[sd_ProductType] = @productType ,[sd_Shape] = @shape ,[sd_ProductConfiguration] = @productConfiguration ,[sd_BaseProductType] = @baseProductType ,[sd_DescriptionTypeID] = @descriptionTypeID ,[sd_SubUnitType] = @subUnitType ,[sd_SeriesID] = @seriesID ,[sd_ProductTypeID] = @productTypeID ,[sd_ShapeID] = @shapeID ,[sd_ProductConfigurationID] = @productConfigurationID ,[sd_BaseProductTypeID] = @baseProductTypeID ,[sd_SubUnitTypeID] = @subUnitTypeID WHERE [sd_ID] = @id ";
            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    PopulateBaseUnitParameters(sourceBaseUnit, command, true);
                    command.ExecuteNonQuery();
                }
            }

            // The base-unit cache is reloaded so later GetBaseUnit calls see the new values.
            ReloadBaseUnitDataSet();
        }

        public void UpdateAssembly(BaseObjects.Assembly sourceAssembly)
        {
            // Name and order are always written. The optional clauses below each start with ", "
            // so that they can follow the previous SET item.
            string sqlQueryString = "UPDATE BOM_Assemblies SET asm_Name = @name, asm_AssemblyOrder = @order";

            // A null AssemblyType leaves the stored type unchanged, but a null ParentAssembly
            // clears the stored parent. The parameters added below follow the same two conditions.
            if (sourceAssembly.AssemblyType != null)
            {
                sqlQueryString += ", asm_AssemblyTypeID = @type";
                sqlQueryString += ", asm_AssemblyTypeEnumIndex = @typeEnumIndex";
            }
            if (sourceAssembly.ParentAssembly != null)
            {
                sqlQueryString += ", asm_ParentAssemblyID = @parentAssemblyId";
            }
            else
            {
                // Writing NULL here clears the parent on the assembly row only. The copies in
                // BOM_ShortDescToAssembly change only through UpdateParentAssemblyReferences.
                sqlQueryString += ", asm_ParentAssemblyID = NULL";
            }
            sqlQueryString += " WHERE asm_ID = @id";

            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    command.Parameters.AddWithValue("@name", sourceAssembly.Name);
                    command.Parameters.AddWithValue("@order", sourceAssembly.Order);
                    if (sourceAssembly.AssemblyType != null)
                    {
                        command.Parameters.AddWithValue("@type", Convert.ToInt32(sourceAssembly.AssemblyType.ID));
                        command.Parameters.AddWithValue("@typeEnumIndex", sourceAssembly.AssemblyType.EnumIndex);
                    }
                    if (sourceAssembly.ParentAssembly != null)
                    {
                        command.Parameters.AddWithValue("@parentAssemblyId", Convert.ToInt32(sourceAssembly.ParentAssembly.ID));
                    }
                    // @id is added last, but SQL Server matches parameters by name, so the order
                    // of the Add calls does not matter.
                    command.Parameters.AddWithValue("@id", Convert.ToInt32(sourceAssembly.ID));

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// The instructions cache is not reloaded, so GetInstruction returns the old name and order
        /// until ReloadInstructionsDataSet runs.
        /// </summary>
        public void UpdateInstruction(Instruction sourceInstruction)
        {
            // Classification is not written here; it changes only through
            // UpdateInstructionClasification, after CanInstructionChangeClasification.
            string sqlQueryString = "UPDATE BOM_Instructions SET inst_Name = @name, inst_InstructionOrder = @order ";
            // A null InstructionType leaves the stored type unchanged, as in UpdateAssembly.
            if (sourceInstruction.InstructionType != null)
            {
                sqlQueryString += ", inst_InstructionTypeID = @typeId, inst_InstructionTypeEnumIndex = @typeEnumIndex";
            }
            sqlQueryString += " WHERE inst_ID = @id";

            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    command.Parameters.AddWithValue("@name", sourceInstruction.Name);
                    command.Parameters.AddWithValue("@order", sourceInstruction.Order);
                    if (sourceInstruction.InstructionType != null)
                    {
                        // The parameter names here are @typeId and @typeEnumIndex, which differ
                        // from the ones AddInstruction uses. Each name must match its own SQL
                        // text.
                        command.Parameters.AddWithValue("@typeId", Convert.ToInt32(sourceInstruction.InstructionType.ID));
                        command.Parameters.AddWithValue("@typeEnumIndex", sourceInstruction.InstructionType.EnumIndex);
                    }
                    command.Parameters.AddWithValue("@id", Convert.ToInt32(sourceInstruction.ID));

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// The instruction's current classification and newClasification must both be non-null, or
        /// the Equals calls below throw. Example: changing "Part" to "part" returns true at once,
        /// while "Part" to "Assembly" asks the stored procedure.
        /// </summary>
        public bool CanInstructionChangeClasification(Instruction instruction, string newClasification)
        {
            // An unchanged classification, or a change to "Both", is allowed without asking the
            // database, because "Both" covers both kinds of use.
            if (instruction.Clasification.Equals(newClasification, StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            if (newClasification.Equals("Both", StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }

            bool returnBool = false;
            // The connection is opened just before ExecuteScalar and closed right after. The using
            // block also closes it if the call throws.
            using (SqlConnection sCon = GetSQLConnection(Settings.ConnectionString))
            {
                using (SqlCommand command = new SqlCommand("CanInstructionChangeClasification", sCon))
                {
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.AddWithValue("@InstructionID", Convert.ToInt32(instruction.ID));
                    command.Parameters.AddWithValue("@NewClasification", newClasification);

                    sCon.Open();

                    object result = command.ExecuteScalar();

                    sCon.Close();

                    if (result != null && result != DBNull.Value)
                    {
                        // The procedure must return 1 to allow the change. NULL, no row, or any
                        // other value means not allowed.
                        returnBool = Convert.ToInt32(result) == 1;
                    }
                }
            }

            return returnBool;
        }

        /// <summary>
        /// No check is made here; the classification on the object is written as is. The
        /// instructions cache is not reloaded.
        /// </summary>
        public void UpdateInstructionClasification(Instruction instruction)
        {
            using (SqlConnection sCon = GetSQLConnection(Settings.ConnectionString))
            {
                using (SqlCommand command = new SqlCommand("UpdateInstructionClasification", sCon))
                {
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.AddWithValue("@InstructionID", Convert.ToInt32(instruction.ID));
                    command.Parameters.AddWithValue("@NewClasification", instruction.Clasification);

                    sCon.Open();

                    command.ExecuteNonQuery();

                    sCon.Close();
                }
            }
        }

        /// <summary>
        /// Example for instruction 12: unit 3, marked Assigned with an existing row, is updated in
        /// place. Unit 5, Assigned with no row, is added. Unit 8, not Assigned but with a row, is
        /// deleted. Units of measure missing from the list keep their rows.
        /// </summary>
        public void UpdateInstructionToUnitOfMeasure(IList<BaseObjects.InstructToUOM> unitsOfMeasure)
        {
            // Every entry is taken to belong to the same instruction as the first; only that
            // instruction's rows are loaded.
            if (unitsOfMeasure.Count == 0)
            {
                return;
            }
            string selectString = "SELECT * FROM BOM_InstructionToUnitOfMeasure WHERE BOM_InstructionToUnitOfMeasure.InstID = " + unitsOfMeasure[0].InstructionID.ToString();

            using (SqlConnection connection = new SqlConnection(oSettings.ConnectionString))
            {
                using (SqlCommand command = new SqlCommand(selectString, connection))
                {
                    using (SqlDataAdapter adapter = new SqlDataAdapter(command))
                    {
                        // SqlCommandBuilder generates the INSERT, UPDATE and DELETE commands from
                        // the SELECT. That needs BOM_InstructionToUnitOfMeasure to have a primary
                        // key returned by SELECT *.
                        using (SqlCommandBuilder builder = new SqlCommandBuilder(adapter))
                        {
                            using (DataSet dataSet = new DataSet())
                            {
                                // Fill opens and closes the connection itself, and the adapter's
                                // Update later reopens it the same way.
                                adapter.Fill(dataSet, "BOM_InstructionToUnitOfMeasure");

                                // Each entry is handled on its own. An existing row is updated or
                                // deleted, and a missing row is added or skipped, depending on
                                // Assigned.
                                foreach (BaseObjects.InstructToUOM oUOM in unitsOfMeasure)
                                {
                                    bool update = false;
                                    DataRow updateRow;
                                    // Rows are matched by unit of measure only, which is enough
                                    // because the table was filtered to one instruction.
                                    DataRow[] updateRows = dataSet.Tables[0].Select("UOMID = " + oUOM.UnitOfMeasureID.ToString());
                                    if (updateRows.Length > 0)
                                    {
                                        updateRow = dataSet.Tables[0].Rows[dataSet.Tables[0].Rows.IndexOf(updateRows[0])];
                                        // An existing row that is no longer assigned is marked for
                                        // deletion. An unassigned unit with no row is skipped.
                                        if (!oUOM.Assigned)
                                        {
                                            // Delete only marks the row. The DELETE command is
                                            // sent when the adapter's Update runs at the end.
                                            updateRow.Delete();
                                            continue;
                                        }
                                        else
                                        {
                                            update = true;
                                        }
                                    }
                                    else
                                    {
                                        if (!oUOM.Assigned)
                                        {
                                            continue;
                                        }
                                        updateRow = dataSet.Tables[0].NewRow();
                                    }

                                    updateRow["InstID"] = oUOM.InstructionID;
                                    updateRow["UOMID"] = oUOM.UnitOfMeasureID;
                                    updateRow["RoundingPrecision"] = oUOM.Precision;
                                    updateRow["PrecisionUOM"] = oUOM.PrecisionUnitOfMeasure;
                                    // The rounding direction enum is stored as its int value.
                                    updateRow["RoundingDirection"] = (int)oUOM.RoundDirection;
                                    // An existing row is already in the table and is changed in
                                    // place. Only new rows are added.
                                    if (!update)
                                    {
                                        // Adding marks the row as new, so Update sends an INSERT
                                        // for it. Rows changed in place are sent as UPDATEs.
                                        dataSet.Tables[0].Rows.Add(updateRow);
                                    }
                                }

                                // All inserts, updates and deletes are sent in one Update call,
                                // without an explicit transaction.
                                adapter.Update(dataSet, "BOM_InstructionToUnitOfMeasure");
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Units of measure are not cached, so the change is seen by the next GetAllUnitOfMeasure
        /// or BuildUnitOfMeasureLists call.
        /// </summary>
        public void UpdateUnitOfMeasure(UnitOfMeasure unitOfMeasure)
        {
            // The parameter name "@desciption" must match the spelling in the SQL text above.
            string sqlQueryString = "UPDATE BOM_UnitOfMeasure SET Measurement = @measurement, MeasureType = @type, Description = @desciption, UOMType = @uomType WHERE BOM_UnitOfMeasure.ID = @id";

            using (SqlConnection sCon = new SqlConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    command.Parameters.AddWithValue("@measurement", unitOfMeasure.Measurement);
                    command.Parameters.AddWithValue("@type", unitOfMeasure.MeasureType);
                    command.Parameters.AddWithValue("@desciption", unitOfMeasure.Description);
                    command.Parameters.AddWithValue("@uomType", unitOfMeasure.UOMType);
                    // The ID is bound without conversion, unlike the string IDs of the other
                    // objects, which go through Convert.ToInt32.
                    command.Parameters.AddWithValue("@id", unitOfMeasure.ID);
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Like AddPart, the SpecialOrder flag is always written. The parts cache is not reloaded,
        /// so GetPart returns the old values until ReloadPartsDataSet runs.
        /// </summary>
        public void UpdatePart(Part sourcePart)
        {
            string sqlQueryString = "UPDATE BOM_Parts SET prt_Name = @name, prt_Description = @description, prt_PartOrder = @order, prt_UnitOfMeasure = @unitOfMeasure, prt_LeadTime = @leadTime, prt_SpecialOrder = @specialOrder ";
            sqlQueryString += "WHERE prt_ID = @id";

            using (SqlConnection sCon = GetSQLConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    command.Parameters.AddWithValue("@name", sourcePart.Name);
                    command.Parameters.AddWithValue("@description", sourcePart.Description);
                    command.Parameters.AddWithValue("@order", sourcePart.Order);
                    command.Parameters.AddWithValue("@unitOfMeasure", sourcePart.UnitOfMeasure);
                    command.Parameters.AddWithValue("@leadTime", sourcePart.LeadTime);
                    command.Parameters.AddWithValue("@specialOrder", sourcePart.SpecialOrder);
                    // Convert.ToInt32 throws FormatException for a non-numeric part ID before the
                    // update runs.
                    command.Parameters.AddWithValue("@id", Convert.ToInt32(sourcePart.ID));

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// The routing-code cache is not reloaded here, so GetRoutingCode keeps the old code and
        /// order until ReloadRoutingCodesDataSet runs.
        /// </summary>
        public void UpdateRoutingCode(RoutingCode sourceRoutingCode)
        {
            string sqlQueryString = "UPDATE BOM_RoutingCodes SET rc_Code = @code, rc_Order = @order WHERE rc_ID = @id";

            using (SqlConnection sCon = GetSQLConnection(oSettings.ConnectionString))
            {
                sCon.Open();

                using (SqlCommand command = new SqlCommand(sqlQueryString, sCon))
                {
                    command.Parameters.AddWithValue("@code", sourceRoutingCode.Code);
                    command.Parameters.AddWithValue("@order", sourceRoutingCode.Order);
                    command.Parameters.AddWithValue("@id", Convert.ToInt32(sourceRoutingCode.ID));

                    command.ExecuteNonQuery();
                }
            }
        }

        public void BuildUnitOfMeasureLists(ref BindingList<UnitOfMeasure> MetricList, ref BindingList<UnitOfMeasure> ImperialList)
        {
            // Only rows with UOMType 1 are read. MeasureType 1 goes to the metric list and 2 to
            // the imperial list; other values are dropped.
            string strSQLCommand = "SELECT * FROM BOM_UnitOfMeasure WHERE UOMType = 1";
            SqlConnection dataConnection = new SqlConnection(oSettings.ConnectionString);
            SqlCommand sqlCommand = new SqlCommand(strSQLCommand, dataConnection);
            sqlCommand.CommandType = CommandType.Text;

            // The adapter opens the closed connection for Fill and closes it afterwards; it is
            // never opened explicitly here.
            SqlDataAdapter uomAdapter = new SqlDataAdapter(sqlCommand);
            DataSet uomData = new DataSet();
            BindingList<UnitOfMeasure> metricUnitList = new BindingList<UnitOfMeasure>();
            BindingList<UnitOfMeasure> imperialUnitList = new BindingList<UnitOfMeasure>();
            uomAdapter.Fill(uomData, "BOM_UnitOfMeasure");
            foreach (DataRow valueRow in uomData.Tables[0].Rows)
            {
                int dataID;
                int dataType;
                string dataMeasurement;
                string dataDescription;

                int.TryParse(valueRow["ID"].ToString(), out dataID);
                // A MeasureType that fails to parse leaves dataType at 0, so that row falls to the
                // default case and is dropped from both lists.
                int.TryParse(valueRow["MeasureType"].ToString(), out dataType);
                dataMeasurement = valueRow["Measurement"].ToString();
                dataDescription = valueRow["Description"].ToString();

                switch (dataType)
                {
                    case 1:
                        // UOMType is always 1 here because of the WHERE clause.
                        metricUnitList.Add(new UnitOfMeasure(dataID, dataMeasurement, dataType, dataDescription, 1));
                        break;
                    case 2:
                        imperialUnitList.Add(new UnitOfMeasure(dataID, dataMeasurement, dataType, dataDescription, 1));
                        break;
                    default:
                        break;
                }
            }
            // The ref arguments are replaced with new lists rather than filled. Other references
            // to the lists that were passed in keep their old contents.
            MetricList = metricUnitList;
            ImperialList = imperialUnitList;
        }

        /// <summary>
        /// Copies the assembly's current parent onto every BOM_ShortDescToAssembly row of that
        /// assembly. UpdateAssembly writes only BOM_Assemblies, so the link rows agree with it only
        /// after both have run.
        /// </summary>
        public void UpdateParentAssemblyReferences(BaseObjects.Assembly oAssembly)
        {
            string sqlCommand = "UPDATE BOM_ShortDescToAssembly SET ";
            if (HelperRoutines.ObjectExists(oAssembly.ParentAssembly))
            {
                sqlCommand += "sd2asm_ParentAssemblyID = " + ToSqlId(oAssembly.ParentAssembly.ID);
            }
            else
            {
                sqlCommand += "sd2asm_ParentAssemblyID = NULL";
            }
            // Example: assembly 12 with parent 4 gives "UPDATE BOM_ShortDescToAssembly SET
            // sd2asm_ParentAssemblyID = 4 WHERE sd2asm_AssemblyID = 12". The affected-row count is
            // not used.
            sqlCommand += " WHERE sd2asm_AssemblyID = " + ToSqlId(oAssembly.ID);
            // The parent is copied to every unit link of the assembly, keeping
            // sd2asm_ParentAssemblyID in step with asm_ParentAssemblyID.
            ExecuteSQLNonQuery(oSettings.ConnectionString, sqlCommand);
        }

        #endregion
    }
    #endregion
}
