/*
 * Reads and writes editor reference data in SQL Server through ADO.NET, as one part of the
 * EditorRemoteDataAccess class. Each method that queries opens its own SqlConnection, runs one
 * command and disposes the connection, command and reader through nested using blocks, so no
 * connection or reader outlives a call. All of them use m_sPPlusConnectionString except
 * GetAvailableDiscounts, which opens a separate connection string. Most lookups turn rows into
 * NameIDList entries, or into key/value pairs with the display text as key and the ID as value.
 * Touch quote products move between rows and objects through a matched reader and parameter pair.
 * The product group link methods touch the database only when ValidPPConnectionString returns
 * true.
 */
#region Using Statements
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq; // IEnumerable<>
using System.Reflection;
using System.Text;
using TormeVex;
using TormeVex.AutomationRules;
using TormeVex.BillOfMaterials;
using TormeVex.BusinessLogic;
using TormeVex.CatalogSearch;
using TormeVex.Configuration;
using TormeVex.Configuration.Pricing;
using TormeVex.DataManagement;
using TormeVex.EditRemote;
using TormeVex.ModifierGroups;
using TormeVex.NameValue;
using TormeVex.ProductGroups;
using TormeVex.ProductManagement;
using TormeVex.Rules;
using TormeVex.SchemaValidation;
using TormeVex.SelectionTable;
using TormeVex.SerializedObjectManagement;
using TormeVex.SystemMessages;
using TormeVex.UnitLibrary;
using TormeVex.UserManagement;
using TormeVex.Utility;
#endregion

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// This class implements IEditorDataAccess for a Paradigm Plus architecture.
    /// </summary>
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        #region Touch Quote Item Methods

        /// <summary>
        /// Maps one row to a TouchQuoteProduct by column position, so the query must return its
        /// columns in the order Id, BackendName, DisplayName, icon, SortOrder, StepSetID, Enabled.
        /// GetInt32 and GetString need matching column types and throw on a null value, so the icon
        /// is the only column this method lets be null.
        /// </summary>
        private TouchQuoteProduct FillTouchQuoteProductFromReader(SqlDataReader reader)
        {
            // Enabled is stored as an integer: Convert.ToBoolean turns 0 into false and any other
            // value, such as 1 or 2, into true.
            TouchQuoteProduct product = new TouchQuoteProduct
            {
                Id = reader.GetInt32(0),
                BackendName = reader.GetString(1),
                DisplayName = reader.GetString(2),
                SortOrder = reader.GetInt32(4),
                StepSetID = reader.GetInt32(5),
                Enabled = Convert.ToBoolean(reader.GetInt32(6))
            };

            // Only process if we actually returned an icon image
            if (!reader.IsDBNull(3))
            {
                // The null check uses ordinal 3 and the value is read by the column name Icon, so
                // the query has to put the Icon column in fourth place for both to refer to the
                // same value. When that column is null, this assignment is skipped and Image is
                // left as the object was constructed.
                product.Image = (byte[])reader["Icon"];
            }

            return product;
        }

        /// <summary>
        /// Mirrors FillTouchQuoteProductFromReader in the other direction: the same fields it reads
        /// are sent out as parameters. Enabled goes back to an integer and a missing icon goes out
        /// as a database null. The @-prefixed names must match the placeholders in whatever command
        /// text the caller supplies.
        /// </summary>
        private void PopulateTouchQuoteProductParameters(TouchQuoteProduct product, SqlCommand command)
        {
            command.Parameters.AddWithValue("@ID", product.Id);
            command.Parameters.AddWithValue("@backendName", product.BackendName);
            command.Parameters.AddWithValue("@displayName", product.DisplayName);

            // Add the icon parameter
            SqlParameter iconParam = new SqlParameter("@Icon", SqlDbType.Image);

            // Only set the value if we actually have an icon
            if (product.Image != null)
                iconParam.Value = product.Image;
            else
                iconParam.Value = DBNull.Value;

            // The icon parameter is built with an explicit SqlDbType.Image so its type is fixed
            // even when the value is DBNull. SqlClient does not send a parameter whose Value is
            // left null, which is why the null case was mapped to DBNull.Value before this Add.
            command.Parameters.Add(iconParam);
            command.Parameters.AddWithValue("@SortOrder", product.SortOrder);
            command.Parameters.AddWithValue("@StepSetID", product.StepSetID);
            // Convert.ToInt32 writes true as 1 and false as 0. Both values read back through
            // Convert.ToBoolean in FillTouchQuoteProductFromReader as the same flag.
            command.Parameters.AddWithValue("@Enabled", Convert.ToInt32(product.Enabled));
        }

        #endregion Touch Quote Item Methods

        #region IEditorDataAccess Implementation

        /// <summary>
        /// Returns the Mapping text from the first row dbo.ImportMapping yields, or an empty
        /// string. With no WHERE or ORDER BY, whichever row the server returns first is used.
        /// SaveImportMapping writes only the row with ID 1.
        /// </summary>
        public string GetImportMapping()
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT Mapping from dbo.ImportMapping", conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        // The && short-circuits, so IsDBNull is checked only after Read has placed
                        // the reader on a row.
                        if (reader.Read() && reader.IsDBNull(0) == false)
                        {
                            return reader.GetString(0);
                        }
                    }
                }
            }

            // Reached both when the table is empty and when Mapping is null, so callers get an
            // empty string rather than null in either case.
            return string.Empty;
        }

        /// <summary>
        /// Blank input clears the table and any other text is upserted into the row with ID 1, so
        /// the mapping is kept as a single row through this method.
        /// </summary>
        public void SaveImportMapping(string data)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // Example: data of null, "" or "   " deletes every row in dbo.ImportMapping, after
                // which GetImportMapping returns an empty string.
                if (string.IsNullOrWhiteSpace(data))
                {
                    using (SqlCommand command = new SqlCommand("delete from dbo.ImportMapping", conn))
                    {
                        command.ExecuteNonQuery();
                    }
                    // Returning here skips the MERGE, so blank text is never stored as a mapping.
                    return;
                }
                // The source is a one-row derived table holding ID 1. MERGE therefore updates
                // Mapping when a row with ID 1 exists and inserts that row otherwise. Repeated
                // saves change the same row instead of adding new ones.
                using (SqlCommand command = new SqlCommand(@"MERGE dbo.ImportMapping AS [Target]
                                    USING(SELECT 1 AS ID) AS[Source]
                                    ON[Target].ID = [Source].ID
                                    WHEN MATCHED THEN UPDATE SET[Target].Mapping = @Mapping
                                    WHEN NOT MATCHED THEN INSERT(Id, Mapping) VALUES([Source].ID, @Mapping);", conn))
                {
                    command.Parameters.AddWithValue("@Mapping", data);
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Removes every link of one type whose object is keyed by a Guid. When
        /// ValidPPConnectionString returns false nothing runs, and the caller gets no sign of
        /// whether a delete happened.
        /// </summary>
        public void DeleteProductGroupLinks(LinkedObjectsForProductGroups linkType, Guid linkedObjectID)
        {
            if (ValidPPConnectionString())
            {
                using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();
                    using (SqlCommand command = new SqlCommand("DELETE FROM ProductGroupLinks WHERE ObjectIDGuid = @ObjectIDGuid and LinkType = @LinkType", conn))
                    {
                        command.Parameters.AddWithValue("ObjectIDGuid", linkedObjectID);
                        // The enum is cast to int so LinkType is compared by its numeric value,
                        // which is also how AddProductGroupLinks stores it.
                        command.Parameters.AddWithValue("LinkType", (int)linkType);
                        command.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Counterpart of the Guid overload that matches on ObjectIDInt instead. Each link row
        /// stores its object either in ObjectIDGuid or in ObjectIDInt.
        /// </summary>
        public void DeleteProductGroupLinks(LinkedObjectsForProductGroups linkType, int linkedObjectID)
        {
            if (ValidPPConnectionString())
            {
                using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();
                    using (SqlCommand command = new SqlCommand("DELETE FROM ProductGroupLinks WHERE ObjectIDInt = @ObjectIDInt and LinkType = @LinkType", conn))
                    {
                        command.Parameters.AddWithValue("ObjectIDInt", linkedObjectID);
                        command.Parameters.AddWithValue("LinkType", (int)linkType);
                        command.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Deletes the links of every type that belong to one product group. It works from the
        /// group side, where the two overloads above work from the linked object's side.
        /// </summary>
        public void DeleteProductGroupLinksByProductGroup(int productGroupID)
        {
            if (ValidPPConnectionString())
            {
                using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();
                    using (SqlCommand command = new SqlCommand("DELETE FROM ProductGroupLinks WHERE ProductGroupID = @ProductGroupID", conn))
                    {
                        command.Parameters.AddWithValue("ProductGroupID", productGroupID);
                        command.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Inserts one link row and reports whether it ran. False means ValidPPConnectionString was
        /// false or both object IDs were null; true means the insert completed. Example:
        /// objectIDGuid null and objectIDInt 42 stores a null ObjectIDGuid and 42 in ObjectIDInt.
        /// If both are given, both columns are filled.
        /// </summary>
        public bool AddProductGroupLinks(int productGroupID, LinkedObjectsForProductGroups linkType, Guid? objectIDGuid, int? objectIDInt)
        {
            if (ValidPPConnectionString() && (objectIDGuid != null || objectIDInt != null))
            {
                string sqlText =
                    @"INSERT INTO ProductGroupLinks
                                   (ProductGroupID, ObjectIDGuid, ObjectIDInt, LinkType) 
                                   VALUES 
                                   (@ProductGroupID, @ObjectIDGuid, @ObjectIDInt, @LinkType)";

                using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();

                    using (SqlCommand command = new SqlCommand(sqlText, conn))
                    {
                        command.Parameters.AddWithValue("ProductGroupID", productGroupID);
                        command.Parameters.AddWithValue("LinkType", (int)linkType);
                        // A Guid? with no value boxes to null, and a null parameter value is not
                        // sent, so the empty case is written as DBNull.Value. The ObjectIDInt
                        // check below follows the same pattern.
                        if (objectIDGuid != null)
                            command.Parameters.AddWithValue("ObjectIDGuid", objectIDGuid);
                        else
                            command.Parameters.AddWithValue("ObjectIDGuid", DBNull.Value);

                        if (objectIDInt != null)
                            command.Parameters.AddWithValue("ObjectIDInt", objectIDInt);
                        else
                            command.Parameters.AddWithValue("ObjectIDInt", DBNull.Value);

                        command.ExecuteNonQuery();
                    }
                }
                // Exceptions from Open or ExecuteNonQuery propagate out of the method, so true is
                // returned only after the insert has executed.
                return true;
            }
            return false;
        }

        /// <summary>
        /// Adds a parameter with an explicit SqlDbType instead of letting AddWithValue infer one
        /// from the value. It then sets the value by looking the parameter up again under the same
        /// name.
        /// </summary>
        private void CreateParams(SqlCommand Command, string PropertyName, SqlDbType Type, object Value)
        {
            Command.Parameters.Add(PropertyName, Type);
            Command.Parameters[PropertyName].Value = Value;
        }

        /// <summary>
        /// Updates Description and SplitPoint of one rule in a single statement. A RuleID with no
        /// matching row changes nothing and raises no error, since the affected-row count is not
        /// checked.
        /// </summary>
        public void SaveRuleDescription(int ruleID, string ruleDescription, int splitPoint)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("update Rules set Description = @Description, SplitPoint = @SplitPoint where RuleID = @RuleID", conn))
                {
                    command.Parameters.AddWithValue("@RuleID", ruleID);
                    command.Parameters.AddWithValue("@Description", ruleDescription);
                    command.Parameters.AddWithValue("@SplitPoint", splitPoint);
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Builds name/ID pairs with the name as key. Duplicate names are kept because the result
        /// is a list, not a dictionary. Order is whatever the server returns, since the query has
        /// no ORDER BY.
        /// </summary>
        public KeyValuePair<string, int>[] GetEntryDoorGroupNames()
        {
            var result = new List<KeyValuePair<string, int>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand("SELECT ID, Name FROM EntryDoorGroupDefinitions", conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // The ID is turned into text and parsed back, which accepts any
                            // integer column type. A null ID becomes an empty string, and
                            // int.Parse then throws a FormatException.
                            result.Add(new KeyValuePair<string, int>(reader["Name"].ToString(), int.Parse(reader["ID"].ToString())));
                        }
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Lists every pricebook as a NameID in server order. A null name becomes an empty string
        /// through ToString. Convert.ToInt32 cannot convert DBNull, so a null ID throws.
        /// </summary>
        public NameIDList GetPriceBookNames()
        {
            var result = new NameIDList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // Append the pricebooks
                using (SqlCommand command = new SqlCommand("SELECT ID, Name FROM PricebooksIdentityID", conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new NameID()
                            {
                                Name = reader["Name"].ToString(),
                                ID = Convert.ToInt32(reader["ID"])
                            });
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Builds the list from GetProductGroups instead of its own query, copying each pair's Key
        /// into ID and Value into Name, in the order GetProductGroups yields them.
        /// </summary>
        public NameIDList GetProductGroupNames()
        {
            NameIDList result = new NameIDList();
            foreach (var pg in GetProductGroups(null))
            {
                result.Add(new NameID()
                {
                    Name = pg.Value,
                    ID = pg.Key
                });
            }

            return result;
        }

        /// <summary>
        /// Gets the mull question nameIDs.
        /// </summary>
        /// <returns>NameIDList.</returns>
        public NameIDList GetMullQuestionNames()
        {
            // BackendName serves as the display name and QuestionID as the ID for each mull
            // question.
            var result = new NameIDList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT QuestionID, BackendName FROM MullQuestions", conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new NameID()
                            {
                                Name = reader["BackendName"].ToString(),
                                ID = Convert.ToInt32(reader["QuestionID"])
                            });
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Loads the price modifiers of one pricebook and sorts them in memory by Name using
        /// string.Compare. That comparison is culture-sensitive and places a null name before any
        /// text. Example: "Apple" sorts before "banana" regardless of case, where an ordinal sort
        /// would put every capitalised name first.
        /// </summary>
        public PriceModList GetPricingModifiersLimitedInfo(int priceBookID)
        {
            var result = new List<PriceMod>();
            // SELECT * is read by column name in GetPriceModFromReader, so extra columns are
            // ignored, but ID, Name, PriceModType and Category must exist.
            string commandText = @"SELECT * FROM PriceModsIdentityID WHERE PricebookID = @PriceBookID";
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand(commandText, conn))
                {
                    command.Parameters.AddWithValue("@PriceBookID", priceBookID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            PriceMod priceMod = GetPriceModFromReader(reader);
                            result.Add(priceMod);
                        }
                    }
                }
            }

            // An empty result skips the sort and is returned as an empty PriceModList.
            if (result.Count > 0)
                result.Sort(delegate (PriceMod x, PriceMod y)
                {
                    return string.Compare(x.Name, y.Name);
                });

            return new PriceModList(result);
        }

        /// <summary>
        /// Returns the modifier with the given ID, or null when no row matches. Only the first row
        /// is read.
        /// </summary>
        public PriceMod GetPricingModifier(int priceModID)
        {
            PriceMod result = null;
            string commandText = @"SELECT * FROM PriceModsIdentityID WHERE ID = @priceModID";
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand command = new SqlCommand(commandText, conn))
                {
                    command.Parameters.AddWithValue("@priceModID", priceModID);
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            result = GetPriceModFromReader(reader);
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// ID and Name use direct casts, so ID must be an int column and Name must be non-null, or
        /// an InvalidCastException is thrown. PriceModType goes through Convert.ToInt32, so smaller
        /// integer column types also work. An integer outside the enum's named values still casts
        /// and yields an unnamed enum value.
        /// </summary>
        private PriceMod GetPriceModFromReader(SqlDataReader reader)
        {
            PriceMod result = new PriceMod();
            result.ID = (int)reader["ID"];
            result.Name = (string)reader["Name"];
            result.Type = (PriceModTypes)Convert.ToInt32(reader["PriceModType"]);

            // Category starts as None and is overwritten only when the column holds a value, so a
            // null Category always maps to None.
            result.Category = PriceModCategory.None;
            if (reader["Category"] != DBNull.Value)
            {
                result.Category = (PriceModCategory)Convert.ToInt32(reader["Category"]);
            }

            return result;
        }

        /// <summary>
        /// Returns the pricing variables of one pricebook, already ordered by name in SQL. No
        /// client-side sort is needed, unlike GetPricingModifiersLimitedInfo.
        /// </summary>
        public NameIDList GetPricingVariables(int priceBookID)
        {
            var result = new NameIDList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT ID, Name FROM PricingVariablesIdentityID WHERE PriceBookID = @id ORDER BY NAME", conn))
                {
                    command.Parameters.AddWithValue("@id", priceBookID);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new NameID()
                            {
                                Name = reader["Name"].ToString(),
                                ID = Convert.ToInt32(reader["ID"])
                            });
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Same shape as GetPricingVariables, over the pricing lookups table, again ordered by name
        /// in SQL.
        /// </summary>
        public NameIDList GetPricingLookups(int priceBookID)
        {
            var result = new NameIDList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT ID, Name FROM PricingLookupsIdentityID WHERE PriceBookID = @id ORDER BY Name", conn))
                {
                    command.Parameters.AddWithValue("@id", priceBookID);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new NameID()
                            {
                                Name = reader["Name"].ToString(),
                                ID = Convert.ToInt32(reader["ID"])
                            });
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns each distinct, non-null discount name once, sorted. NOLOCK reads without taking
        /// shared locks, so rows that other transactions are still changing may be seen. Example:
        /// rows "Spring", null, "Bulk", "Spring" give ["Bulk", "Spring"].
        /// </summary>
        public List<string> GetAvailableDiscounts()
        {
            HashSet<string> result = new HashSet<string>();

            string commandText = @"SELECT DiscountName FROM dbo.Discounts WITH (NOLOCK)";

            // Discounts come from the BrabeRen database, not the Paradigm Plus connection that
            // the other methods use.
            using (SqlConnection conn = new SqlConnection(m_sBrabeRenConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand(commandText, conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            if (reader["DiscountName"] != DBNull.Value)
                            {
                                string discountName = reader["DiscountName"].ToString();

                                if (!result.Contains(discountName))
                                {
                                    result.Add(discountName);
                                }
                            }
                        }
                    }
                }
            }

            // The HashSet has no defined order, so it is copied to a list and sorted with the
            // default string comparer, which is culture-sensitive.
            List<string> resultList = result.ToList();

            if (resultList.Count > 0)
                resultList.Sort();

            return resultList;
        }

        /// <summary>
        /// Each pair holds the assembly name as key and asm_ID converted to text as value, ordered
        /// by name in SQL.
        /// </summary>
        public KeyValuePair<string, string>[] GetBOMAssemblyNames()
        {
            var result = new List<KeyValuePair<string, string>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT asm_ID, asm_Name FROM BOM_Assemblies ORDER BY asm_Name", conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new KeyValuePair<string, string>(reader["asm_Name"].ToString(), reader["asm_ID"].ToString()));
                        }
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Same pattern as GetBOMAssemblyNames for parts: the name is the key and the ID text is
        /// the value.
        /// </summary>
        public KeyValuePair<string, string>[] GetBOMPartNames()
        {
            var result = new List<KeyValuePair<string, string>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT prt_ID, prt_Name FROM BOM_Parts ORDER BY prt_name", conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new KeyValuePair<string, string>(reader["prt_Name"].ToString(), reader["prt_ID"].ToString()));
                        }
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Returns instructions classified as Assembly or Both. An instruction marked Both also
        /// appears in GetBOMPartInstructions.
        /// </summary>
        public KeyValuePair<string, string>[] GetBOMAssemblyInstructions()
        {
            var result = new List<KeyValuePair<string, string>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT inst_ID, inst_Name FROM BOM_Instructions WHERE inst_Clasification = N'Assembly' OR inst_Clasification = N'Both' ORDER BY inst_Name", conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new KeyValuePair<string, string>(reader["inst_Name"].ToString(), reader["inst_ID"].ToString()));
                        }
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Part-side counterpart of GetBOMAssemblyInstructions. It shares every instruction
        /// classified as Both.
        /// </summary>
        public KeyValuePair<string, string>[] GetBOMPartInstructions()
        {
            var result = new List<KeyValuePair<string, string>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT inst_ID, inst_Name FROM BOM_Instructions WHERE inst_Clasification = N'Part' OR inst_Clasification = N'Both' ORDER BY inst_Name", conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new KeyValuePair<string, string>(reader["inst_Name"].ToString(), reader["inst_ID"].ToString()));
                        }
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Routing codes are keyed by their code text, since the table is read for rc_Code rather
        /// than a name column.
        /// </summary>
        public KeyValuePair<string, string>[] GetBOMRoutingCodeNames()
        {
            var result = new List<KeyValuePair<string, string>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT rc_ID, rc_Code FROM BOM_RoutingCodes ORDER BY rc_Code", conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new KeyValuePair<string, string>(reader["rc_Code"].ToString(), reader["rc_ID"].ToString()));
                        }
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Builds a display label by joining seven columns with " - ", with sd_ID as the value, for
        /// one description type. Example: "Door", "S1", null, "Rect", "C", "B", "U" give "Door - S1
        /// -  - Rect - C - B - U", because a null column converts to an empty string through
        /// DBNull.ToString.
        /// </summary>
        public KeyValuePair<string, string>[] GetBOMBaseUnits(int baseUnitType)
        {
            var result = new List<KeyValuePair<string, string>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT sd_ID, sd_ShortDescription, sd_Series, sd_ProductType, sd_Shape, sd_ProductConfiguration, sd_BaseProductType, sd_SubUnitType FROM BOM_ShortDescID WHERE sd_DescriptionTypeID = @baseUnitType ORDER BY sd_ShortDescription", conn))
                {
                    command.Parameters.AddWithValue("@baseUnitType", baseUnitType);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new KeyValuePair<string, string>(reader["sd_ShortDescription"].ToString() + " - " + reader["sd_Series"].ToString() + " - " + reader["sd_ProductType"].ToString() + " - " + reader["sd_Shape"].ToString() + " - " + reader["sd_ProductConfiguration"].ToString() + " - " + reader["sd_BaseProductType"].ToString() + " - " + reader["sd_SubUnitType"].ToString(), reader["sd_ID"].ToString()));
                        }
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Lookup tables are paired as name and ID text, ordered by name in SQL.
        /// </summary>
        public KeyValuePair<string, string>[] GetBOMLookupTables()
        {
            var result = new List<KeyValuePair<string, string>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT blt_ID, blt_Name FROM BOM_LookupTables ORDER BY blt_Name", conn))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new KeyValuePair<string, string>(reader["blt_Name"].ToString(), reader["blt_ID"].ToString()));
                        }
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Returns every virtual function. The overload below narrows the list to those mapped to
        /// one rule type.
        /// </summary>
        public KeyValuePair<string, string>[] GetBOMVirtualFunctionNames()
        {
            var result = new List<KeyValuePair<string, string>>();

            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (var command = new SqlCommand("SELECT vf_ID, vf_Name FROM BOM_VirtualFunctions ORDER BY vf_Name", conn))
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new KeyValuePair<string, string>(reader["vf_Name"].ToString(), reader["vf_ID"].ToString()));
                        }
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Only functions joined to the given rule type through BOM_VirtualFunctionToRuleType are
        /// returned, so a function with no mapping for that type never appears. A function mapped
        /// to the same type in more than one row appears once per row, since the join does not
        /// remove duplicates.
        /// </summary>
        public KeyValuePair<string, string>[] GetBOMVirtualFunctionNames(SimpleRuleTypes targetRuleType)
        {
            var result = new List<KeyValuePair<string, string>>();

            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                string commandText = "SELECT vf_ID, vf_Name FROM BOM_VirtualFunctions INNER JOIN BOM_VirtualFunctionToRuleType ON (BOM_VirtualFunctions.vf_ID = BOM_VirtualFunctionToRuleType.VirtualFunctionID) WHERE BOM_VirtualFunctionToRuleType.RuleType = @ruleType ORDER BY vf_name";

                using (var command = new SqlCommand(commandText, conn))
                {
                    //This comparison is value based and takes into account values that might not have been defined.
                    command.Parameters.AddWithValue("@ruleType", Convert.ToInt32(targetRuleType));

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            result.Add(new KeyValuePair<string, string>(reader["vf_Name"].ToString(), reader["vf_ID"].ToString()));
                        }
                    }
                }
            }

            return result.ToArray();
        }

        /// <summary>
        /// Returns vf_FunctionName, not the vf_Name shown in the lists above, for one function. It
        /// returns an empty string when no row matches; a null value also gives an empty string
        /// through DBNull.ToString.
        /// </summary>
        public string GetBOMVirtualFunctionDefinitionName(int virtualFunctionID)
        {
            string result = "";

            using (var conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                string commandText = "SELECT vf_FunctionName FROM BOM_VirtualFunctions WHERE vf_ID = @id";

                using (var command = new SqlCommand(commandText, conn))
                {
                    command.Parameters.AddWithValue("@id", virtualFunctionID);

                    using (var reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            result = reader["vf_FunctionName"].ToString();
                        }
                    }
                }
            }

            return result;
        }
        #endregion
    }
}
