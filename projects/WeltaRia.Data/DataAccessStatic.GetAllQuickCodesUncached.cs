/*
 * Reads catalog data from an open database connection into application objects. It merges quick
 * codes from up to four tables into one sorted list, and builds an OR-joined template query that
 * fills a window template combo with series names and window and windowset IDs. It also loads
 * touch-quote products and their windowset filters, an import mapping, and dimension answers. The
 * database schema version decides which queries run and which columns are requested. Each query
 * method creates and disposes its own command and reader on the connection it is given, while the
 * two rounding helpers touch no database.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using System.Data;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using TormeVex;
using WeltaRia;
using System.Text;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Builds a new list from up to four sources, in this order: WindowsetStandards,
        /// WindowsetStandards2 with its group, QuickCode, and FullyConfiguredQuickCodes. Every
        /// entry gets dataAccess.CurrentBrandID and a QuickCodeType that records which source it
        /// came from. The final sort by QuickCodeComparer decides the returned order, so each
        /// query's order by clause only affects the order in which rows are added.
        /// </summary>
        private static WeltaRia.QuickCodeList GetAllQuickCodesUncached(IInternalDataAccess dataAccess, System.Data.IDbConnection conn)
        {
            WeltaRia.QuickCodeList quickCodes = new WeltaRia.QuickCodeList();

            System.Text.StringBuilder commandText = new System.Text.StringBuilder();

            // A failure anywhere in this first query, whether in execution or in converting a row,
            // is swallowed. Rows added before the failure stay in the list, and the method moves
            // on to the next source.
            try
            {
                commandText.Length = 0;

                commandText.Append("select standardid, quickcode, WSID from WindowsetStandards").AppendWithNoLock(dataAccess.LocalDataProviderType);
                // Filtering out null quick codes lets the (string) cast on QuickCode succeed for
                // every row that comes back.
                commandText.Append(" where quickcode is not null order by quickcode");
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = commandText.ToString();
                    command.CommandType = CommandType.Text;

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            WeltaRia.QuickCode quickCode = new WeltaRia.QuickCode();
                            quickCode.BrandID = dataAccess.CurrentBrandID;
                            quickCode.Code = (string)reader["QuickCode"];
                            // Parsing the column's string form gives a Guid whether the provider
                            // returns a Guid or its text.
                            quickCode.ID = new Guid(reader["StandardID"].ToString());
                            quickCode.QuickCodeType = QuickCodeTypes.LayoutStandardWithColor;
                            quickCode.StopAtLayout = false;
                            // Convert.ToInt32 throws on DBNull. Here that exception is absorbed by
                            // the surrounding catch and ends this source early.
                            quickCode.WSID = Convert.ToInt32(reader["WSID"]);
                            quickCodes.Add(quickCode);
                        }
                    }
                }
            }
            catch { }

            // Unlike the first and third sources, this query and the fourth have no try/catch. An
            // error here reaches the caller, and no list is returned.
            commandText.Length = 0;
            commandText.Append("select standardid, quickcode, WSID, Height, Width, NumberWide, groupname from WindowsetStandards2").AppendWithNoLock(dataAccess.LocalDataProviderType);
            // The left join keeps standards that have no group. For those rows groupname comes
            // back as DBNull, which the check further down leaves unset.
            commandText.Append(" left join WindowSetStandardGroup").AppendWithNoLock(dataAccess.LocalDataProviderType);
            commandText.Append(" on WindowSetStandardGroup.groupid = WindowsetStandards2.groupid");
            commandText.Append(" where quickcode is not null order by quickcode");
            using (IDbCommand command = conn.CreateCommand())
            {
                command.CommandText = commandText.ToString();
                command.CommandType = CommandType.Text;

                using (IDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        WeltaRia.QuickCode quickCode = new WeltaRia.QuickCode();
                        quickCode.BrandID = dataAccess.CurrentBrandID;
                        quickCode.Code = (string)reader["QuickCode"];
                        quickCode.ID = new Guid(reader["StandardID"].ToString());
                        quickCode.QuickCodeType = QuickCodeTypes.LayoutWithTemplate;
                        quickCode.StopAtLayout = false;
                        quickCode.WSID = Convert.ToInt32(reader["WSID"]);
                        // Height, Width, NumberWide and WSID are converted with no null check, so
                        // a DBNull in any of them throws and aborts the whole method.
                        quickCode.Height = Convert.ToSingle(reader["Height"]);
                        quickCode.Width = Convert.ToSingle(reader["Width"]);
                        quickCode.NumberWide = Convert.ToInt32(reader["NumberWide"]);
                        if (reader["GroupName"] != DBNull.Value)
                        {
                            quickCode.GroupName = (string)reader["GroupName"];
                        }
                        quickCodes.Add(quickCode);
                    }
                }
            }

            // The column list grows with the schema: 28 and later adds Description, and 35 and
            // later adds the four product-tree columns. Because the checks are nested, the tree
            // columns are only requested when the first check also passes.
            commandText.Length = 0;
            commandText.Append("select id,code,stopatlayout,Windowsetid,numberwide");
            if (dataAccess.CurrentSchemaVersion >= DBSchemaVersions.Schema28)
            {
                commandText.Append(",Description");
                if (dataAccess.CurrentSchemaVersion >= DBSchemaVersions.Schema35)
                {
                    commandText.Append(",TreeID,TreeOrder,ProductTreeImageLocation,ProductTreeDisplayName");
                }
            }
            commandText.Append(" from QuickCode").AppendWithNoLock(dataAccess.LocalDataProviderType);
            commandText.Append(" order by code");
            // As with the first source, any failure in this query is swallowed, and the entries
            // read so far are kept.
            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = commandText.ToString();
                    command.CommandType = CommandType.Text;

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            WeltaRia.QuickCode quickCode = new WeltaRia.QuickCode();
                            quickCode.BrandID = dataAccess.CurrentBrandID;
                            quickCode.Code = (string)reader["Code"];
                            quickCode.ID = new Guid(reader["ID"].ToString());
                            quickCode.QuickCodeType = QuickCodeTypes.LayoutStandard;
                            // Only this source reads StopAtLayout from the database. The other
                            // three always set it to false.
                            quickCode.StopAtLayout = Convert.ToBoolean(reader["StopAtLayout"]);
                            quickCode.WSID = Convert.ToInt32(reader["WindowSetID"]);
                            quickCode.NumberWide = Convert.ToInt32(reader["NumberWide"]);
                            // These reads repeat the exact schema tests used to build the SELECT,
                            // so a column is only looked up by name when it was requested.
                            // Changing one test without the other makes the reader indexer fail on
                            // an absent column.
                            if (dataAccess.CurrentSchemaVersion >= DBSchemaVersions.Schema28)
                            {
                                if (reader["Description"] != DBNull.Value)
                                {
                                    quickCode.Description = reader["Description"].ToString();
                                }
                                if (dataAccess.CurrentSchemaVersion >= DBSchemaVersions.Schema35)
                                {
                                    if (reader["TreeID"] != DBNull.Value)
                                    {
                                        quickCode.TreeID = Convert.ToInt32(reader["TreeID"]);
                                    }
                                    if (reader["TreeOrder"] != DBNull.Value)
                                    {
                                        quickCode.TreeOrder = Convert.ToInt32(reader["TreeOrder"]);
                                    }
                                    if (reader["ProductTreeImageLocation"] != DBNull.Value)
                                    {
                                        quickCode.ProductTreeImageRelativePath = reader["ProductTreeImageLocation"].ToString();
                                    }
                                    if (reader["ProductTreeDisplayName"] != DBNull.Value)
                                    {
                                        quickCode.ProductTreeDisplayName = reader["ProductTreeDisplayName"].ToString();
                                    }
                                }
                            }
                            quickCodes.Add(quickCode);
                        }
                    }
                }
            }
            catch { }

            // This source is only read for schema 28 and later. It has no null filter on the code,
            // and ToString() turns a DBNull code into an empty string rather than throwing.
            if (dataAccess.CurrentSchemaVersion >= DBSchemaVersions.Schema28)
            {
                commandText.Length = 0;
                commandText.Append("select Id,QuickCode,Description");
                if (dataAccess.CurrentSchemaVersion >= DBSchemaVersions.Schema35)
                {
                    commandText.Append(",TreeID,TreeOrder,ProductTreeImageLocation,ProductTreeDisplayName");
                }
                commandText.Append(" from FullyConfiguredQuickCodes").AppendWithNoLock(dataAccess.LocalDataProviderType);
                // Only rows whose QuickCodeType column equals 1 are read. Each one becomes a
                // StackSize entry, and no WSID is assigned to it.
                commandText.Append(" where QuickCodeType = 1");
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = commandText.ToString();
                    command.CommandType = CommandType.Text;

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            WeltaRia.QuickCode quickCode = new WeltaRia.QuickCode();
                            quickCode.BrandID = dataAccess.CurrentBrandID;
                            quickCode.Code = reader["QuickCode"].ToString();
                            quickCode.ID = new Guid(reader["ID"].ToString());
                            quickCode.QuickCodeType = QuickCodeTypes.StackSize;
                            quickCode.StopAtLayout = false;
                            if (reader["Description"] != DBNull.Value)
                            {
                                quickCode.Description = reader["Description"].ToString();
                            }
                            if (dataAccess.CurrentSchemaVersion >= DBSchemaVersions.Schema35)
                            {
                                if (reader["TreeID"] != DBNull.Value)
                                {
                                    quickCode.TreeID = Convert.ToInt32(reader["TreeID"]);
                                }
                                if (reader["TreeOrder"] != DBNull.Value)
                                {
                                    quickCode.TreeOrder = Convert.ToInt32(reader["TreeOrder"]);
                                }
                                if (reader["ProductTreeImageLocation"] != DBNull.Value)
                                {
                                    quickCode.ProductTreeImageRelativePath = reader["ProductTreeImageLocation"].ToString();
                                }
                                if (reader["ProductTreeDisplayName"] != DBNull.Value)
                                {
                                    quickCode.ProductTreeDisplayName = reader["ProductTreeDisplayName"].ToString();
                                }
                            }

                            quickCodes.Add(quickCode);
                        }
                    }
                }
            }

            // Sorting happens after all four sources are merged, so entries from different tables
            // end up interleaved as QuickCodeComparer orders them.
            quickCodes.TrimToSize();
            quickCodes.Sort(new QuickCodeComparer());

            return quickCodes;
        }

        /// <summary>
        /// Queries Templates for every (Type, ID) pair that the combo's settings call for, joined
        /// with OR. It then fills wtc with the series backend names and the window and windowset
        /// IDs found. When Remote is true, a WITH (NOLOCK) table hint is added.
        /// </summary>
        internal static void FillWindowTemplateCombo(WeltaRia.WindowTemplateCombo wtc, IDbConnection Connection, bool Remote, DBSchemaVersions SchemaVersion)
        {
            string cmd = "SELECT * FROM Templates";
            if (Remote) cmd += " WITH (NOLOCK)";
            cmd += " WHERE";

            // The first flag puts " OR" in front of every clause except the first. Example: with
            // SeriesID 5 and every other optional setting None, the text reads " WHERE (Type =
            // <series> AND ID = 5) OR (Type = <shape> AND ID = <shape>)".
            bool first = true;

            if (wtc.SeriesID > 0)
            {
                if (first) first = false; else cmd += " OR";
                cmd += " (Type = " + ((int)TemplateTypes.Series).ToString() + " AND ID = " + wtc.SeriesID.ToString() + ")";
            }
            if (wtc.ProductType != ProductTypes.None)
            {
                if (first) first = false; else cmd += " OR";
                cmd += " (Type = " + ((int)TemplateTypes.ProductType).ToString() + " AND ID = " + ((int)wtc.ProductType).ToString() + ")";
            }
            // The shape clause is added unconditionally, so the WHERE clause always has at least
            // one condition.
            if (first) first = false; else cmd += " OR";
            cmd += " (Type = " + ((int)TemplateTypes.ShapeType).ToString() + " AND ID = " + ((int)wtc.Shape).ToString() + ")";
            if (wtc.ProductConfiguration != ProductConfigurations.None)
            {
                if (first) first = false; else cmd += " OR";
                cmd += " (Type = " + ((int)TemplateTypes.Configuration).ToString() + " AND ID = " + ((int)wtc.ProductConfiguration).ToString() + ")";
            }
            if (wtc.BaseProductType != ProductTypes.None)
            {
                if (first) first = false; else cmd += " OR";
                cmd += " (Type = " + ((int)TemplateTypes.BaseProductType).ToString() + " AND ID = " + ((int)wtc.BaseProductType).ToString() + ")";
            }
            if (wtc.SubUnitType != SubUnitTypes.None)
            {
                if (first) first = false; else cmd += " OR";
                cmd += " (Type = " + ((int)TemplateTypes.SubUnitType).ToString() + " AND ID = " + ((int)wtc.SubUnitType).ToString() + ")";
            }

            // Each entry in SplitList adds another SubUnitType clause. This can repeat
            // wtc.SubUnitType, in which case the query just matches the same rows again.
            if (wtc.SplitList != null)
            {
                foreach (SubUnitTypes suType in wtc.SplitList)
                {
                    if (first) first = false; else cmd += " OR";
                    cmd += " (Type = " + ((int)TemplateTypes.SubUnitType).ToString() + " AND ID = " + ((int)suType).ToString() + ")";
                }
            }

            using (IDbCommand command = Connection.CreateCommand())
            {
                command.CommandText = cmd;
                command.CommandType = CommandType.Text;

                using (IDataReader reader = command.ExecuteReader())
                {
                    // Loaded is set as soon as the reader opens, before any rows are read. An
                    // empty result therefore still counts as loaded, but if ExecuteReader throws,
                    // Loaded is left unchanged.
                    wtc.Loaded = true;
                    while (reader.Read())
                    {
                        TemplateTypes curType = (TemplateTypes)Convert.ToInt32(reader["Type"]);
                        if (TemplateTypes.Series == curType)
                        {
                            // The series backend name is the backend name of a series in the Series table
                            wtc.SeriesBackendName = (string)reader["BackendName"];
                            // V79 : Support for Sw2020 legacy profile series backend name
                            if (SchemaVersion >= DBSchemaVersions.Schema79 && reader["ProfileSeriesBackendName"] != DBNull.Value)
                            {
                                // The && stops these optional columns from being touched on
                                // schemas older than 79 or 83, where the SELECT * result may not
                                // contain them.
                                wtc.ProfileSeriesBackendName = (string)reader["ProfileSeriesBackendName"];
                            }
                            if (SchemaVersion >= DBSchemaVersions.Schema83 && reader["ImageLocation"] != DBNull.Value)
                            {
                                wtc.SeriesImagePath = (string)reader["ImageLocation"];
                            }
                        }
                        // A WID that is DBNull or negative adds nothing. Otherwise, non-sub-unit
                        // rows add their window ID once to WindowIDs, and duplicates are skipped.
                        object wid = reader["WID"];
                        if (wid != DBNull.Value)
                        {
                            int windowID = Convert.ToInt32(wid);
                            if (windowID >= 0)
                            {
                                if (curType != TemplateTypes.SubUnitType)
                                {
                                    if (!wtc.WindowIDs.Contains(windowID))
                                    {
                                        wtc.WindowIDs.Add(windowID);
                                    }
                                }
                                else
                                {
                                    // Example: with SubUnitType 3 and SplitList {3, 4}, the row
                                    // with ID 3 sets SubUnitTypeWindowID, and the WID from the row
                                    // with ID 4 goes into RemoveWindowIDs.
                                    Int32 subUnitType = Convert.ToInt32(reader["ID"]);
                                    if (subUnitType == Convert.ToInt32(wtc.SubUnitType))
                                    {
                                        wtc.SubUnitTypeWindowID = windowID;
                                    }
                                    else if (!wtc.RemoveWindowIDs.Contains(windowID))
                                    {
                                        wtc.RemoveWindowIDs.Add(windowID);
                                    }
                                }
                            }
                        }
                        // Sub-unit rows never contribute windowset IDs. The wid variable is reused
                        // here to hold the WSID column.
                        if (curType != TemplateTypes.SubUnitType)
                        {
                            wid = reader["WSID"];
                            if (wid != DBNull.Value)
                            {
                                int windowSetID = Convert.ToInt32(wid);
                                if (windowSetID >= 0)
                                {
                                    if (!wtc.WindowSetIDs.Contains(windowSetID))
                                    {
                                        wtc.WindowSetIDs.Add(windowSetID);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the product whose ID matches, or null when no row exists. Because the loop
        /// returns on its first row, it behaves like a single if, and any further rows are ignored.
        /// </summary>
        internal static AssessmentTQProduct GetTouchQuoteInfo(IDbConnection connection, int id)
        {
            using (System.Data.IDbCommand cmd = connection.CreateCommand())
            {
                cmd.CommandText = "SELECT ID, BackendName, DisplayName, StepSetID, Enabled, Icon from TouchQuoteProducts where id = @id";
                IDbDataParameter param = cmd.CreateParameter();
                param.DbType = DbType.Int32;
                param.ParameterName = "@id";
                param.Value = id;
                cmd.Parameters.Add(param);

                using (System.Data.IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Values are read by position, so this mapping depends on the exact column
                        // order in the SELECT above. The ID column fills both NomenclatureID and
                        // ProductId. Enabled is read as an int and is true for any non-zero value,
                        // and GetString throws if a name is DBNull.
                        AssessmentTQProduct retVal = new AssessmentTQProduct()
                        {
                            NomenclatureID = reader.GetInt32(0),
                            NomenclatureBackendName = reader.GetString(1),
                            NomenclatureDisplayName = reader.GetString(2),
                            StepSetID = reader.GetInt32(3),
                            Enabled = Convert.ToBoolean(reader.GetInt32(4)),
                            ProductId = reader.GetInt32(0)
                        };

                        // WSID and WSDisplayName are copies of the nomenclature values, not
                        // separate columns.
                        retVal.WSID = retVal.NomenclatureID;
                        retVal.WSDisplayName = retVal.NomenclatureDisplayName;

                        object oIcon = reader[5];
                        // A DBNull icon becomes null. Any other value is cast directly to a byte
                        // array.
                        retVal.Icon = (oIcon == null || DBNull.Value == oIcon) ? null : (byte[])oIcon;

                        return retVal;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Returns null both for schemas older than 97 and when the product has no linked
        /// windowsets. A non-null result therefore always holds at least one ID, and the HashSet
        /// collapses repeated windowset IDs.
        /// </summary>
        internal static HashSet<int> GetTouchQuoteProductWindowsetFiltering(IDbConnection connection, DBSchemaVersions schemaVersion, int productID)
        {
            HashSet<int> retVal = null;
            if (schemaVersion >= DBSchemaVersions.Schema97)
            {
                using (System.Data.IDbCommand idbCommand = connection.CreateCommand())
                {
                    idbCommand.CommandText = "SELECT WindowsetID from TouchQuoteProductsWindowsets where ProductID = @ProductID";
                    IDbDataParameter param = idbCommand.CreateParameter();
                    param.DbType = DbType.Int32;
                    param.ParameterName = "@ProductID";
                    param.Value = productID;
                    idbCommand.Parameters.Add(param);

                    using (System.Data.IDataReader idataReader = idbCommand.ExecuteReader())
                    {
                        while (idataReader.Read())
                        {
                            if (retVal == null)
                            {
                                retVal = new HashSet<int>();
                            }
                            retVal.Add(idataReader.GetInt32(0));
                        }
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Returns the Mapping value from the first row only. The result is string.Empty when the
        /// schema is older than 105, when the table is empty, or when that first value is DBNull.
        /// </summary>
        internal static string GetImportMapping(IDbConnection connection, DBSchemaVersions schemaVersion)
        {
            if (schemaVersion >= DBSchemaVersions.Schema105)
            {
                using (System.Data.IDbCommand idbCommand = connection.CreateCommand())
                {
                    idbCommand.CommandText = "SELECT Mapping from ImportMapping";
                    using (System.Data.IDataReader idataReader = idbCommand.ExecuteReader())
                    {
                        if (idataReader.Read())
                        {
                            if (!idataReader.IsDBNull(0))
                            {
                                return idataReader.GetString(0);
                            }
                        }
                    }
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Picks the lowest ProductID linked to the windowset, because of the ascending ORDER BY.
        /// Example: if windowset 12 is linked to products 7 and 3, the result is 3. The result is
        /// null when the schema is older than 96 or when there is no link.
        /// </summary>
        internal static int? GetTouchQuoteProductIdFromWSID(IDbConnection connection, int wsid, DBSchemaVersions schemaVersion)
        {
            if (schemaVersion >= DBSchemaVersions.Schema96)
            {
                using (System.Data.IDbCommand idbCommand = connection.CreateCommand())
                {
                    idbCommand.CommandText = "SELECT ProductID from TouchQuoteProductsWindowsets where windowsetid = @windowsetid ORDER BY ProductID";
                    IDbDataParameter param = idbCommand.CreateParameter();
                    param.DbType = DbType.Int32;
                    param.ParameterName = "@windowsetid";
                    param.Value = wsid;
                    idbCommand.Parameters.Add(param);

                    using (System.Data.IDataReader idataReader = idbCommand.ExecuteReader())
                    {
                        if (idataReader.Read())
                        {
                            return idataReader.GetInt32(0);
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Returns an empty list, not null, for schemas older than 96. Products come back in
        /// SortOrder, and each row is mapped exactly as in GetTouchQuoteInfo, so the two mappings
        /// have to stay in step.
        /// </summary>
        internal static List<AssessmentTQProduct> GetTouchQuoteProducts(IDbConnection connection, DBSchemaVersions schemaVersion)
        {
            List<AssessmentTQProduct> retVal = new List<AssessmentTQProduct>();
            if (schemaVersion >= DBSchemaVersions.Schema96)
            {
                using (System.Data.IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = "SELECT ID, BackendName, DisplayName, StepSetID, Enabled, Icon from TouchQuoteProducts ORDER BY SortOrder";

                    using (System.Data.IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            AssessmentTQProduct toAdd = new AssessmentTQProduct()
                            {
                                NomenclatureID = reader.GetInt32(0),
                                NomenclatureBackendName = reader.GetString(1),
                                NomenclatureDisplayName = reader.GetString(2),
                                StepSetID = reader.GetInt32(3),
                                Enabled = Convert.ToBoolean(reader.GetInt32(4)),
                                ProductId = reader.GetInt32(0)
                            };

                            toAdd.WSID = toAdd.NomenclatureID;
                            toAdd.WSDisplayName = toAdd.NomenclatureDisplayName;

                            object oIcon = reader[5];
                            toAdd.Icon = (oIcon == null || DBNull.Value == oIcon) ? null : (byte[])oIcon;

                            retVal.Add(toAdd);
                        }
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Gives the comparison operator strings for width and height: "=" where a dimension is not
        /// rounded and "&gt;" where it is. Example: RoundByHeight yields "=" for width and "&gt;"
        /// for height, and any other code throws.
        /// </summary>
        internal static void GetRoundTypeOperators(PricingReturnCodes RoundType, out string WidthOperator, out string HeightOperator)
        {
            switch (RoundType)
            {
                case PricingReturnCodes.None:
                    WidthOperator = "=";
                    HeightOperator = "=";
                    break;
                case PricingReturnCodes.RoundByWidth:
                    WidthOperator = ">";
                    HeightOperator = "=";
                    break;
                case PricingReturnCodes.RoundByHeight:
                    WidthOperator = "=";
                    HeightOperator = ">";
                    break;
                case PricingReturnCodes.RoundByWidthAndHeight:
                    WidthOperator = ">";
                    HeightOperator = ">";
                    break;
                default:
                    throw new Exception("Unsupported rounding type" + Environment.NewLine + RoundType.ToString());
            }
        }

        /// <summary>
        /// Produces a four-element array that starts with None and is followed by three rounding
        /// codes in the order set by RoundingLogic. In every branch the array holds each of the
        /// four codes exactly once.
        /// </summary>
        internal static void DetermineRoundingOrderOfPrecedence(RoundFirst RoundingLogic, out PricingReturnCodes[] OrderOfPrecedence, out bool ByHeight)
        {
            PricingReturnCodes First, Second, Third;

            if (RoundingLogic == RoundFirst.HeightRoundsCostNone)
            {
                ByHeight = true;
                First = PricingReturnCodes.RoundByHeight;
                Second = PricingReturnCodes.RoundByWidth;
                Third = PricingReturnCodes.RoundByWidthAndHeight;
            }
            else if (RoundingLogic == RoundFirst.WidthRoundsCostNone)
            {
                ByHeight = false;
                First = PricingReturnCodes.RoundByWidth;
                Second = PricingReturnCodes.RoundByHeight;
                Third = PricingReturnCodes.RoundByWidthAndHeight;
            }
            else if (RoundingLogic == RoundFirst.HeightRoundsCostRoundsWidth)
            {
                // In the two "Costs" variants, the first code after None rounds the dimension
                // opposite to ByHeight. Example: WidthRoundsCostRoundsHeight gives [None,
                // RoundByHeight, RoundByWidthAndHeight, RoundByWidth] with ByHeight false.
                ByHeight = true;
                First = PricingReturnCodes.RoundByWidth;
                Second = PricingReturnCodes.RoundByWidthAndHeight;
                Third = PricingReturnCodes.RoundByHeight;
            }
            else if (RoundingLogic == RoundFirst.WidthRoundsCostRoundsHeight)
            {
                ByHeight = false;
                First = PricingReturnCodes.RoundByHeight;
                Second = PricingReturnCodes.RoundByWidthAndHeight;
                Third = PricingReturnCodes.RoundByWidth;
            }
            else
            {
                throw new Exception("unhandled RoundFirst enum " + RoundingLogic.ToString());
            }

            OrderOfPrecedence = new PricingReturnCodes[] { PricingReturnCodes.None, First, Second, Third };
        }

        /// <summary>
        /// Chooses the answer, linking and hover tables from DimType, then reads every answer
        /// linked to ObjectID and appends it to the matching Dimension in dl. Any DimType other
        /// than the window-set and window ones, WindowTube included, uses the window-group tables,
        /// which have no hover table.
        /// </summary>
        internal static void LoadDimensionAnswers(int ObjectID, DimensionList dl, TranslationTables DimType, bool Remote, System.Data.IDbConnection Connection, WeltaRia.DBSchemaVersions SchemaVersion, bool EnableTranslator, Translator Translator)
        {
            string AnswerTable, LinkingTable, LinkingColumn, AnswerHoverDataTable;
            if (DimType == TranslationTables.WindowSetDimension)
            {
                AnswerTable = "DimensionAnswers";
                LinkingTable = "DimensionsToDimensionAnswers";
                LinkingColumn = "WindowSetID";
                AnswerHoverDataTable = "DimensionAnswersHoverData";
            }
            else if (DimType == TranslationTables.WindowDimension)
            {
                AnswerTable = "WindowDimensionAnswers";
                LinkingTable = "WindowDimensionsToDimensionAnswers";
                LinkingColumn = "WindowID";
                AnswerHoverDataTable = "WindowDimensionAnswersHoverData";
            }
            else
            {
                AnswerTable = "WindowGroupDimensionAnswers";
                LinkingTable = "WindowGroupDimensionsToDimensionAnswers";
                LinkingColumn = "WindowGroupID";
                AnswerHoverDataTable = null;
            }

            string cmd = "SELECT L.DimensionID," +
                            "A.AnswerID,A.DisplayName,A.FloatValue";
            // AnswerOrder is requested for schema 6 and later, or whenever the data is local. The
            // same condition appears again in the ORDER BY and in the read loop, and all three
            // must match because columns are read by position.
            if (SchemaVersion >= DBSchemaVersions.Schema6) cmd += ",A.AnswerOrder";
            else if (!Remote) cmd += ",A.AnswerOrder";
            cmd += ",A.Visible,A.BackendName";
            if (SchemaVersion >= DBSchemaVersions.Schema10) cmd += ",A.HelpImage,A.HelpDescription";
            if (SchemaVersion >= DBSchemaVersions.Schema66) cmd += ",A.InfoLinkURL,A.InfoLinkIconURL,A.InfoLinkToolTipMessage";
            // The hover column and its join are only added when a hover table exists for this
            // DimType and HasAnswerHoverText allows it for this schema.
            if ((null != AnswerHoverDataTable) && HasAnswerHoverText(SchemaVersion))
            {
                cmd += ",AHD.Text";
            }
            cmd += " FROM (" + AnswerTable + " AS A";
            if (Remote) cmd += " WITH (NOLOCK)";
            cmd += " INNER JOIN " + LinkingTable + " AS L";
            if (Remote) cmd += " WITH (NOLOCK)";
            cmd += " ON A.AnswerID = L.AnswerID)";
            if ((null != AnswerHoverDataTable) && HasAnswerHoverText(SchemaVersion))
            {
                cmd += " LEFT OUTER JOIN " + AnswerHoverDataTable + " AS AHD";
                if (Remote) cmd += " WITH (NOLOCK)";
                cmd += " ON AHD.AnswerID = A.AnswerID";
            }

            // Ordering by DimensionID keeps answers for one dimension together for the cached
            // lookup. AnswerOrder, where the column exists, sets the order in which each
            // dimension's Answers list is filled.
            cmd += " WHERE L." + LinkingColumn + " = @ObjectID ORDER BY L.DimensionID";
            // Rows are sorted by AnswerOrder within each dimension only when that column was
            // selected. Otherwise the order within a dimension is whatever the database returns.
            if ((SchemaVersion >= DBSchemaVersions.Schema6) || !Remote) cmd += ",A.AnswerOrder";

            using (IDbCommand command = Connection.CreateCommand())
            {
                command.CommandText = cmd;

                IDbDataParameter param = command.CreateParameter();

                param.ParameterName = "@ObjectID";
                param.DbType = DbType.Int32;
                param.Value = ObjectID;

                command.Parameters.Add(param);

                using (IDataReader reader = command.ExecuteReader())
                {
                    Dimension curDimension = null;
                    while (reader.Read())
                    {
                        // colIndex walks the columns in SELECT order. Every conditional read below
                        // must sit in the same position and use the same condition as its column
                        // in the query text.
                        int colIndex = 0;

                        Guid dimensionID = new Guid(reader[colIndex++].ToString());
                        // The dimension is only looked up again when the DimensionID changes, and
                        // the ORDER BY keeps each dimension's rows next to each other. When dl
                        // yields null, the row is skipped.
                        if (curDimension == null || curDimension.DimensionID != dimensionID) curDimension = dl[dimensionID];

                        if (curDimension != null)
                        {
                            WeltaRia.Answer a = new Answer();

                            a.ID = new Guid(reader[colIndex++].ToString());
                            string DisplayName = reader[colIndex++].ToString();
                            // The value is read as a double and then narrowed to float, so it can
                            // lose precision.
                            double FloatValue = Convert.ToDouble(reader[colIndex++]);
                            a.FloatValue = (float)FloatValue;

                            // The untranslated DisplayName is kept in a local variable because it
                            // is also the fallback BackendName further down.
                            a.DisplayName = DataAccessStatic.Translate(DisplayName, DimType, a.ID.ToString(), "DisplayName", EnableTranslator, Translator);

                            if ((SchemaVersion >= DBSchemaVersions.Schema6) || !Remote)
                                a.Order = Convert.ToInt32(reader[colIndex++]);
                            // Visible is stored as an integer, where any non-zero value means
                            // true. The same value also becomes DefaultVisible.
                            bool visible = Convert.ToBoolean(Convert.ToInt32(reader[colIndex++]));
                            a.Visible = visible;
                            a.DefaultVisible = visible;

                            // When BackendName is DBNull, the untranslated display name is used in
                            // its place.
                            Object obj = reader[colIndex++];
                            if (obj != DBNull.Value)
                                a.BackendName = (string)obj;
                            else
                                a.BackendName = DisplayName;

                            if (SchemaVersion >= DBSchemaVersions.Schema10)
                            {
                                obj = reader[colIndex++];
                                if (obj != DBNull.Value)
                                    a.HelpImage = (string)obj;

                                obj = reader[colIndex++];
                                if (obj != DBNull.Value)
                                    a.HelpDescription = DataAccessStatic.Translate(obj.ToString(), DimType, a.ID.ToString(), "HelpDescription", EnableTranslator, Translator);
                            }

                            if (SchemaVersion >= DBSchemaVersions.Schema66)
                            {
                                obj = reader[colIndex++];
                                if (obj != DBNull.Value)
                                    a.InfoLinkURL = DataAccessStatic.Translate(obj.ToString(), DimType, a.ID.ToString(), "InfoLinkURL", EnableTranslator, Translator);

                                obj = reader[colIndex++];
                                if (obj != DBNull.Value)
                                    a.InfoLinkIconURL = DataAccessStatic.Translate(obj.ToString(), DimType, a.ID.ToString(), "InfoLinkIconURL", EnableTranslator, Translator);

                                obj = reader[colIndex++];
                                if (obj != DBNull.Value)
                                    a.InfoLinkToolTipMessage = DataAccessStatic.Translate(obj.ToString(), DimType, a.ID.ToString(), "InfoLinkToolTipMessage", EnableTranslator, Translator);
                            }

                            if ((null != AnswerHoverDataTable) && HasAnswerHoverText(SchemaVersion))
                            {
                                // The hover value is not checked for DBNull, so a missing hover
                                // row from the outer join reaches Translate as an empty string.
                                // The translation table is picked to match whichever of the two
                                // hover tables was joined.
                                obj = reader[colIndex++];
                                TranslationTables t = (DimType == TranslationTables.WindowSetDimension) ? TranslationTables.DimensionAnswerHoverData : TranslationTables.WindowDimensionAnswerHoverData;
                                a.HoverText = DataAccessStatic.Translate(obj.ToString(), t, a.ID.ToString(), "Text", EnableTranslator, Translator);
                            }

                            curDimension.Answers.Add(a);

                            // WindowTube answers use exact float equality: the answer whose
                            // FloatValue equals the dimension's current Value becomes the current
                            // answer, recorded as answered by Datapackage.
                            if (DimType == TranslationTables.WindowTube)
                            {
                                if (a.FloatValue == curDimension.Value)
                                    curDimension.SetCurrentAnswerAndAnsweredBy(a, AnsweredBy.Datapackage);
                            }

                        }
                    }
                }
            }
        }

        /// <summary>
        /// True for Schema85 and for Schema87 onward. Schema86 is excluded, so it yields false,
        /// just as older schemas do.
        /// </summary>
        internal static bool HasAnswerHoverText(DBSchemaVersions schemaVersion)
        {
            return schemaVersion >= DBSchemaVersions.Schema87 || schemaVersion == DBSchemaVersions.Schema85;
        }
    }

}
