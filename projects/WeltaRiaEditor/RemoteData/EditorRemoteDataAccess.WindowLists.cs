using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The editor's window and window set lists (FormMain, once a brand is chosen; the window set
    /// mapping's sets in tree order; the window set editor's full window set) and the stacking
    /// screen's inclusions, over the columns the configurator's data access (WeltaRia.Data) and the editor's screens
    /// read: Windows and WindowSets (ID, Name, ObjectTypeID; a full window set's columns as 140
    /// reads one; no query names its info links, which stay unread and unwritten), a template's WID/WSID and Active in
    /// Templates (as piece 8 writes them), Tree, Inclusions and CustomInclusions.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        public WindowList GetAllWindows(bool IgnoreInactiveTemplates)
        {
            WindowList windows = new WindowList();
            ReadWindowList("SELECT W.WindowID, W.Name, W.ObjectTypeID FROM Windows W " +
                "WHERE @IgnoreInactiveTemplates = 0 OR NOT EXISTS (SELECT 1 FROM Templates T WHERE T.WID = W.WindowID AND T.Active = 0) ORDER BY W.WindowID",
                IgnoreInactiveTemplates, (id, name, objectType) => windows.Add(new Window { WindowID = id, stext = name, ObjectType = objectType }));
            return windows;
        }

        public WindowSetList GetAllWindowSets(bool IgnoreInactiveTemplates)
        {
            WindowSetList windowSets = new WindowSetList();
            ReadWindowList("SELECT WS.WindowSetID, WS.Name, WS.ObjectTypeID FROM WindowSets WS " +
                "WHERE @IgnoreInactiveTemplates = 0 OR NOT EXISTS (SELECT 1 FROM Templates T WHERE T.WSID = WS.WindowSetID AND T.Active = 0) ORDER BY WS.WindowSetID",
                IgnoreInactiveTemplates, (id, name, objectType) => windowSets.Add(new WindowSet { WindowSetID = id, stext = name, ObjectType = objectType }));
            return windowSets;
        }

        /// <summary>
        /// The window sets of the product tree, walked as the configurator's data access walks
        /// it for its window sets in the tree: from parent 0, each node's children in TreeOrder
        /// first, then the node's own window sets in fldOrder.
        /// </summary>
        public WindowSetList GetWindowsetsInTreeOrder()
        {
            WindowSetList windowSets = new WindowSetList();
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                AddWindowSetsInTree(conn, 0, windowSets);
            }
            return windowSets;
        }

        private static void AddWindowSetsInTree(SqlConnection conn, int parentID, WindowSetList windowSets)
        {
            List<int> childIDs = new List<int>();
            using (SqlCommand cmd = new SqlCommand("SELECT ID FROM Tree WHERE Parent = @Parent ORDER BY TreeOrder", conn))
            {
                cmd.Parameters.AddWithValue("@Parent", parentID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                        childIDs.Add(reader.GetInt32(0));
                }
            }
            foreach (int childID in childIDs)
                AddWindowSetsInTree(conn, childID, windowSets);
            using (SqlCommand cmd = new SqlCommand("SELECT WindowSetID, Name FROM WindowSets WHERE TreeID = @TreeID ORDER BY fldOrder", conn))
            {
                cmd.Parameters.AddWithValue("@TreeID", parentID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                        windowSets.Add(new WindowSet { WindowSetID = reader.GetInt32(0), stext = reader[1] as string });
                }
            }
        }

        /// <summary>The window set's row (its tree name the DispName the tree shows); null where there is none.</summary>
        public FullWindowSet GetFullWindowSet(int WindowSetID)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT " + FullWindowSetColumns + " FROM WindowSets WHERE WindowSetID = @WindowSetID", conn))
                {
                    cmd.Parameters.AddWithValue("@WindowSetID", WindowSetID);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (!reader.Read())
                            return null;
                        FullWindowSet windowSet = new FullWindowSet
                        {
                            ID = WindowSetID,
                            FullName = reader["Name"] as string ?? string.Empty,
                            TreeName = reader["DispName"] as string ?? string.Empty,
                            TreeID = Convert.ToInt32(reader["TreeID"]),
                            TreeOrder = reader["fldOrder"] == DBNull.Value ? -1 : Convert.ToInt32(reader["fldOrder"]),
                            Facing = (FacingTypes)Convert.ToInt32(reader["Facing"]),
                            Stackable = Convert.ToBoolean(reader["Stackable"]),
                            KeepGrowVisible = Convert.ToBoolean(reader["KeepGrowVisible"]),
                            CenterStack = Convert.ToBoolean(reader["CenterStack"]),
                            MullsDefineStandard = reader["MullsDefineStandard"] != DBNull.Value && Convert.ToBoolean(reader["MullsDefineStandard"]),
                            MinHMull = Convert.ToSingle(reader["MinimumHMull"]),
                            MaxHMull = Convert.ToSingle(reader["MaximumHMull"]),
                            HMullType = (MullQuestionTypes)Convert.ToInt32(reader["HMullType"]),
                            MinVMull = Convert.ToSingle(reader["MinimumVMull"]),
                            MaxVMull = Convert.ToSingle(reader["MaximumVMull"]),
                            VMullType = (MullQuestionTypes)Convert.ToInt32(reader["VMullType"])
                        };
                        if (reader["ObjectTypeID"] != DBNull.Value)
                            windowSet.ObjectType = (WindowObjectTypes)Convert.ToInt32(reader["ObjectTypeID"]);
                        if (reader["SeriesID"] != DBNull.Value)
                            windowSet.SeriesID = Convert.ToInt32(reader["SeriesID"]);
                        if (reader["ProductTypeID"] != DBNull.Value)
                            windowSet.ProductType = (ProductTypes)Convert.ToInt32(reader["ProductTypeID"]);
                        if (reader["BaseProductTypeID"] != DBNull.Value)
                            windowSet.BaseProductType = (ProductTypes)Convert.ToInt32(reader["BaseProductTypeID"]);
                        if (reader["ShapeID"] != DBNull.Value)
                            windowSet.Shape = (WindowTypes)Convert.ToInt32(reader["ShapeID"]);
                        if (reader["ProductConfigurationID"] != DBNull.Value)
                            windowSet.ProductConfiguration = (ProductConfigurations)Convert.ToInt32(reader["ProductConfigurationID"]);
                        if (reader["FlankerCallSizeAvailability"] != DBNull.Value)
                            windowSet.FlankerCallSizeAvailability = (FlankerCallSizeAvailability)Convert.ToByte(reader["FlankerCallSizeAvailability"]);
                        windowSet.RecordExists = true;
                        return windowSet;
                    }
                }
            }
        }

        /// <summary>
        /// Saves the window set as its flags ask (FullWindowSet.NeedsSave): deleted, updated where it
        /// exists, else inserted (an ID below 0 takes the next one); then marks it saved.
        /// </summary>
        public void SaveFullWindowSet(FullWindowSet WSet)
        {
            if (!WSet.NeedsSave)
                return;
            if (WSet.DeleteRecord)
            {
                DeleteWindowSet(WSet.ID);
                WSet.SaveSucceeded();
                return;
            }
            string[] columns = FullWindowSetColumns.Split(new[] { ", " }, StringSplitOptions.None);
            string sql = WSet.RecordExists
                ? "UPDATE WindowSets SET " + string.Join(", ", Array.ConvertAll(columns, c => c + " = @" + c)) + " WHERE WindowSetID = @WindowSetID"
                : "IF @WindowSetID < 0 SELECT @WindowSetID = ISNULL(MAX(WindowSetID), 0) + 1 FROM WindowSets; " +
                  "INSERT INTO WindowSets (WindowSetID, " + FullWindowSetColumns + ") VALUES (@WindowSetID, @" + string.Join(", @", columns) + ")";
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    cmd.Parameters.Add(new SqlParameter("@WindowSetID", SqlDbType.Int) { Value = WSet.ID, Direction = ParameterDirection.InputOutput });
                    cmd.Parameters.AddWithValue("@Name", WSet.FullName ?? string.Empty);
                    cmd.Parameters.AddWithValue("@DispName", WSet.TreeName ?? string.Empty);
                    cmd.Parameters.AddWithValue("@TreeID", WSet.TreeID);
                    cmd.Parameters.AddWithValue("@fldOrder", WSet.TreeOrder);
                    cmd.Parameters.AddWithValue("@Facing", (int)WSet.Facing);
                    cmd.Parameters.AddWithValue("@Stackable", WSet.Stackable ? 1 : 0);
                    cmd.Parameters.AddWithValue("@KeepGrowVisible", WSet.KeepGrowVisible ? 1 : 0);
                    cmd.Parameters.AddWithValue("@CenterStack", WSet.CenterStack ? 1 : 0);
                    cmd.Parameters.AddWithValue("@MullsDefineStandard", WSet.MullsDefineStandard ? 1 : 0);
                    cmd.Parameters.AddWithValue("@MinimumHMull", WSet.MinHMull);
                    cmd.Parameters.AddWithValue("@MaximumHMull", WSet.MaxHMull);
                    cmd.Parameters.AddWithValue("@HMullType", (int)WSet.HMullType);
                    cmd.Parameters.AddWithValue("@MinimumVMull", WSet.MinVMull);
                    cmd.Parameters.AddWithValue("@MaximumVMull", WSet.MaxVMull);
                    cmd.Parameters.AddWithValue("@VMullType", (int)WSet.VMullType);
                    cmd.Parameters.AddWithValue("@ObjectTypeID", (int)WSet.ObjectType);
                    cmd.Parameters.AddWithValue("@SeriesID", WSet.SeriesID);
                    cmd.Parameters.AddWithValue("@ProductTypeID", (int)WSet.ProductType);
                    cmd.Parameters.AddWithValue("@BaseProductTypeID", (int)WSet.BaseProductType);
                    cmd.Parameters.AddWithValue("@ShapeID", (int)WSet.Shape);
                    cmd.Parameters.AddWithValue("@ProductConfigurationID", (int)WSet.ProductConfiguration);
                    cmd.Parameters.AddWithValue("@FlankerCallSizeAvailability", (byte)WSet.FlankerCallSizeAvailability);
                    cmd.ExecuteNonQuery();
                    WSet.ID = Convert.ToInt32(cmd.Parameters["@WindowSetID"].Value);
                }
            }
            WSet.SaveSucceeded();
        }

        /// <summary>The WindowSets columns a full window set is read and saved by, as the configurator reads them.</summary>
        private const string FullWindowSetColumns = "Name, DispName, TreeID, fldOrder, Facing, Stackable, KeepGrowVisible, CenterStack, MullsDefineStandard, " +
            "MinimumHMull, MaximumHMull, HMullType, MinimumVMull, MaximumVMull, VMullType, ObjectTypeID, SeriesID, ProductTypeID, BaseProductTypeID, ShapeID, " +
            "ProductConfigurationID, FlankerCallSizeAvailability";

        /// <summary>Each row's ID, name and object type (NULL: a normal unit) handed to add.</summary>
        private void ReadWindowList(string sql, bool ignoreInactiveTemplates, Action<int, string, WindowObjectTypes> add)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand(sql, conn))
                {
                    cmd.Parameters.AddWithValue("@IgnoreInactiveTemplates", ignoreInactiveTemplates);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            add(Convert.ToInt32(reader[0]), reader[1] as string,
                                reader.IsDBNull(2) ? default(WindowObjectTypes) : (WindowObjectTypes)Convert.ToInt32(reader[2]));
                        }
                    }
                }
            }
        }

        /// <summary>The window set pairs stacked by rule; the caller fills it, adds and deletes pairs, and updates.</summary>
        public SqlDataAdapter GetAllInclusions()
        {
            return InclusionsAdapter("Inclusions", "WindowSetID", "WindowSetIncluded");
        }

        /// <summary>The pairs stacked by hand, with their location and whether they override the rules.</summary>
        public SqlDataAdapter GetAllCustomInclusions()
        {
            return InclusionsAdapter("CustomInclusions", "WindowSetID", "WindowSetIncluded", "Location", "RuleOverride");
        }

        /// <summary>
        /// The stacking the rules give the pair, which the stacking screens compare a custom location
        /// with to mark it as an override: top where Inclusions stacks the second window set on the
        /// first, else neither.
        /// </summary>
        public CustomLocation GetStackingForWindowsetCombination(int WSID1, int WSID2)
        {
            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = new SqlCommand("SELECT COUNT(*) FROM Inclusions WHERE WindowSetID = @WindowSetID AND WindowSetIncluded = @WindowSetIncluded", conn))
                {
                    cmd.Parameters.AddWithValue("@WindowSetID", WSID1);
                    cmd.Parameters.AddWithValue("@WindowSetIncluded", WSID2);
                    return Convert.ToInt32(cmd.ExecuteScalar()) > 0 ? CustomLocation.top : CustomLocation.neither;
                }
            }
        }

        /// <summary>
        /// An adapter over the table's columns; a row is added with all of them and deleted by its
        /// window set pair (the stacking screen replaces a pair's rows, it changes none).
        /// </summary>
        private SqlDataAdapter InclusionsAdapter(string table, params string[] columns)
        {
            SqlConnection conn = new SqlConnection(m_sPPlusConnectionString);
            string list = string.Join(", ", columns);
            SqlDataAdapter adapter = new SqlDataAdapter("SELECT " + list + " FROM " + table, conn);
            adapter.InsertCommand = new SqlCommand("INSERT INTO " + table + " (" + list + ") VALUES (@" + string.Join(", @", columns) + ")", conn);
            foreach (string column in columns)
                adapter.InsertCommand.Parameters.Add("@" + column, SqlDbType.Int, 0, column);
            adapter.DeleteCommand = new SqlCommand("DELETE FROM " + table + " WHERE WindowSetID = @WindowSetID AND WindowSetIncluded = @WindowSetIncluded", conn);
            adapter.DeleteCommand.Parameters.Add("@WindowSetID", SqlDbType.Int, 0, "WindowSetID").SourceVersion = DataRowVersion.Original;
            adapter.DeleteCommand.Parameters.Add("@WindowSetIncluded", SqlDbType.Int, 0, "WindowSetIncluded").SourceVersion = DataRowVersion.Original;
            return adapter;
        }
    }
}
