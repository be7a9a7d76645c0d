/*
 * Reads and writes editor configuration data in a SQL Server database through ADO.NET, mostly
 * through the connection string passed first to the constructor. The constructor reads the
 * UpgraderInfo row right away, so building an instance needs a reachable database. After that, the
 * version and master-data properties are fixed. Most query methods open their own connection, run
 * parameterized SQL and map the rows into call size groups, cases and dimension answers. A
 * window-level or windowset flag chooses between two parallel sets of tables. GetCallSizeGroup
 * chains the group, case and answer queries on one connection. The template-change helpers rewrite
 * stored short descriptions and BOM display names so existing rows keep matching.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Text;

using TormeVex;
using WeltaRiaEditor.Data.General;
using WeltaRiaEditor.Extensions;

namespace WeltaRiaEditor.Data
{
    public partial class EditorRemoteDataAccess : IEditorDataAccess, IDisposable
    {
        /// <summary>
        /// Instead of calling new StandardPKTypes.GetStandardPKType(...)
        /// we do not need to create a new instance each time. 
        /// We can just call to Editor.StandardPKTypes directly. However,
        /// EditorRemote has it's own database and we probably want 
        /// to contain all calls to this new DateAccess class
        /// </summary>
        private StandardPKTypes m_eStdPKType;

        /// <summary>
        /// Set only by LoadUpgraderInfo; stays null when UpgraderInfo has no row or its
        /// ApplicationVersion column is NULL.
        /// </summary>
        private string m_sDBAppVersion;

        /// <summary>
        /// Set only by LoadUpgraderInfo; stays null when there is no row or StandardPKVersion is
        /// NULL.
        /// </summary>
        private string m_sStdPKVersion;

        /// <summary>
        /// Backs LoadUpgraderInfo, CreateParadigmPlusConnection and nearly every query below, and
        /// is exposed read-only through PPConnectionString.
        /// </summary>
        private string m_sPPlusConnectionString;
        /// <summary>
        /// Used by CreateBrabeRenConnection and by the schema version check in
        /// IsCalnovioEnvironmentVersion3.
        /// </summary>
        private string m_sBrabeRenConnectionString;

        private SourceCodeHelper m_SourceCodeHelper;

        private const string CONFIGURATOR_ID = "201891C3-47B7-4B32-926F-68FA57E4834F";

        public string PPConnectionString
        {
            get { return m_sPPlusConnectionString; }
        }

        private string _partsConnectionString = string.Empty;
        private string _pkHistoryConnectionString = string.Empty;



        /// <summary>
        /// Stores the connection strings and then queries UpgraderInfo, so the constructor itself
        /// opens a database connection and lets any connection or query exception escape to the
        /// caller.
        /// </summary>
        public EditorRemoteDataAccess(string PPlusConnectionString, string BraberenConnectionString, string partsConnectionString, string pkHistoryConnectionString, SourceCodeHelper SCHelper)
        {
            m_sPPlusConnectionString = PPlusConnectionString;
            m_sBrabeRenConnectionString = BraberenConnectionString;

            _partsConnectionString = partsConnectionString;
            _pkHistoryConnectionString = pkHistoryConnectionString;

            m_SourceCodeHelper = SCHelper;
            // Must run after m_sPPlusConnectionString is assigned, because LoadUpgraderInfo
            // connects with that field.
            LoadUpgraderInfo();
        }

        #region Disposable
        /// <summary>
        /// No connection is held between calls, because every method opens and closes its own, so
        /// there is nothing to release here.
        /// </summary>
        public void Dispose()
        {
            //leaving in case needed in future.
        }
        #endregion

        /// <summary>
        /// Returns a connection that is already open, or null when the BrabeRen connection string
        /// is null or empty. The caller owns the result, must dispose it and must check for null.
        /// </summary>
        public DbConnection CreateBrabeRenConnection()
        {
            SqlConnection conn = null;
            if (!string.IsNullOrEmpty(m_sBrabeRenConnectionString))
            {
                conn = new SqlConnection(m_sBrabeRenConnectionString);
                conn.Open();
            }
            return conn;
        }

        /// <summary>
        /// Same contract as CreateBrabeRenConnection, but for the ParadigmPlus connection string:
        /// an open connection the caller must dispose, or null when the string is null or empty.
        /// </summary>
        public DbConnection CreateParadigmPlusConnection()
        {
            SqlConnection conn = null;
            if (!string.IsNullOrEmpty(m_sPPlusConnectionString))
            {
                conn = new SqlConnection(m_sPPlusConnectionString);
                conn.Open();
            }
            return conn;
        }

        /// <summary>
        /// Resets all three fields first, so a missing row or NULL columns leave
        /// StandardPKTypes.Unknown and null versions rather than earlier values.
        /// </summary>
        private void LoadUpgraderInfo()
        {
            m_eStdPKType = StandardPKTypes.Unknown;
            m_sDBAppVersion = null;
            m_sStdPKVersion = null;

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // Only one row is read, so the table is handled as a single settings row.
                using (SqlCommand cmd = new SqlCommand("select Top 1 * from UpgraderInfo", conn))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // The Application is the Paradigm Editor app. I know, not really an application, but doh!
                            object val = reader["ApplicationVersion"];
                            if (val != DBNull.Value)
                                m_sDBAppVersion = (string)val;

                            val = reader["StandardPKVersion"];
                            if (val != DBNull.Value)
                                m_sStdPKVersion = (string)val;

                            // Convert.ToInt32 accepts any numeric column type. The enum cast does
                            // not check that the number is a defined StandardPKTypes member.
                            val = reader["StandardPKType"];
                            if (val != DBNull.Value)
                                m_eStdPKType = (StandardPKTypes)Convert.ToInt32(val);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Get the type of source Master Data, either Standard or Domestic, that was used to build this datatbase. 
        /// </summary>
        public StandardPKTypes StandardPKType
        {
            get
            {
                return m_eStdPKType;
            }
        }

        /// <summary>
        /// Gets the version string that shows which version of the Paradigm Editor was used to build this database. 
        /// </summary>
        public string DBAppVersion
        {
            get
            {
                return m_sDBAppVersion;
            }
        }

        /// <summary>
        /// Gets the version string that shows which version of the Paradigm Editor was used to build the source Master Data
        /// information that was used to create this database
        /// </summary>
        public string StandardPKVersion
        {
            get
            {
                return m_sStdPKVersion;
            }
        }

        /// <summary>
        /// A Calnovio environment requires the BrabeRen schema to be version 3, so this gives
        /// the same result as IsCalnovioEnvironmentVersion3.
        /// </summary>
        public bool IsCalnovioEnvironment()
        {
            // ValidCPConnectionString is evaluated first and short-circuits, so the schema query
            // never runs when it returns false.
            return ValidCPConnectionString() && IsCalnovioEnvironmentVersion3();
        }

        public bool IsCalnovioEnvironmentVersion3()
        {
            // The schema version is read through the BrabeRen connection string, not the
            // ParadigmPlus one used elsewhere in this class.
            return ValidCPConnectionString() && ApplicationDatabaseSchema.GetSchemaVersion(m_sBrabeRenConnectionString) == 3;
        }

        /// <summary>
        /// Thin wrapper that reads the window-level table.
        /// </summary>
        public WindowCallSizeGroupList GetAllWindowCallSizeGroups()
        {
            return GetAllCallSizeGroups(true);
        }

        /// <summary>
        /// Thin wrapper that reads the windowset-level table.
        /// </summary>
        public WindowCallSizeGroupList GetAllWindowsetCallSizeGroups()
        {
            return GetAllCallSizeGroups(false);
        }

        /// <summary>
        /// Returns every group row from the selected table, in the order the server returns them.
        /// Cases and answers are not loaded here; GetCallSizeGroup does that.
        /// </summary>
        private WindowCallSizeGroupList GetAllCallSizeGroups(bool isWindowLevel)
        {
            WindowCallSizeGroupList groups = new WindowCallSizeGroupList();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                // The table name is always one of two literals, so the concatenated SQL can only
                // name one of these tables.
                string tableName = isWindowLevel ? "WindowCallSizeGroups" : "WindowsetCallSizeGroups";
                using (SqlCommand cmd = new SqlCommand("SELECT ID, Name, AssignedEntryDoor, AssignedEntryDoorSidelite FROM " + tableName, conn))
                {
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            WindowCallSizeGroup group = new WindowCallSizeGroup();
                            group.ID = reader.GetInt32(0);
                            group.Name = reader.GetString(1);
                            // A NULL bit reads as false. For example, NULL gives false, 0 gives
                            // false and 1 gives true. IsDBNull is checked first so GetBoolean is
                            // never called on NULL.
                            group.AssignedEntryDoor = !reader.IsDBNull(2) && reader.GetBoolean(2);
                            group.AssignedEntryDoorSidelite = !reader.IsDBNull(3) && reader.GetBoolean(3);
                            group.IsWindowLevel = isWindowLevel;

                            groups.Add(group);
                        }
                    }
                }
            }

            return groups;
        }

        /// <summary>
        /// Returns null when no group has groupId. Otherwise it loads the group row, its cases
        /// (sorted), the call size answers for its short description and, for window-level groups,
        /// the UsesRadius and UsesShortSide flags.
        /// </summary>
        public WindowCallSizeGroup GetCallSizeGroup(bool isWindowLevel, int groupId)
        {
            WindowCallSizeGroup group = null;
            // Stays null until the first case row, when FillWindowCallSizeCase loads all templates
            // once and hands the list back through ref for the remaining rows.
            TemplateList templates = null;

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                string tableName = isWindowLevel ? "WindowCallSizeGroups" : "WindowsetCallSizeGroups";
                using (SqlCommand cmd = new SqlCommand("SELECT ID, Name, AssignedEntryDoor, AssignedEntryDoorSidelite FROM " + tableName + " WHERE ID = @GroupID", conn))
                {
                    cmd.Parameters.AddWithValue("@GroupID", groupId);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            group = new WindowCallSizeGroup();
                            group.ID = reader.GetInt32(0);
                            group.Name = reader.GetString(1);
                            group.AssignedEntryDoor = !reader.IsDBNull(2) && reader.GetBoolean(2);
                            group.AssignedEntryDoorSidelite = !reader.IsDBNull(3) && reader.GetBoolean(3);
                            group.IsWindowLevel = isWindowLevel;
                        }
                    }
                }

                // The first reader's using block has already ended, so these further commands can
                // reuse the same open connection.
                if (group != null)
                {
                    string shortDesc = null;

                    tableName = isWindowLevel ? "WindowCallSizeGroupToShortDescription" : "WindowsetCallSizeGroupToShortDescription";
                    using (SqlCommand cmd = new SqlCommand("SELECT GroupID, ShortDesc, BaseProductType, ProductConfig, ProductType, Series, Shape FROM " + tableName + " WHERE GroupID = @GroupID", conn))
                    {
                        cmd.Parameters.AddWithValue("@GroupID", groupId);
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Overwritten on every row, so after the loop it holds the last
                                // row's ShortDesc. With no case rows it stays null and the answer
                                // list is empty.
                                shortDesc = reader[1].ToString();
                                group.Cases.Add(FillWindowCallSizeCase(reader, ref templates));
                            }
                        }
                    }

                    // Sorting relies on WindowCallSizeCase's own ordering. Cases[0] used below is
                    // the first case after sorting, not the first row read.
                    group.Cases.Sort();

                    List<WindowCallSizeAnswer> answers = shortDesc == null ? new List<WindowCallSizeAnswer>() : (isWindowLevel ? GetCallSizeAnswers(shortDesc, conn) : GetWindowsetCallSizeAnswers(shortDesc, conn));
                    // Fallback for shape names: FillWindowCallSizeCase shortens "ClippedCorner" to
                    // "ClipCorner". So when no answers exist under the stored description, the
                    // first case's description is retried with the long spelling, e.g.
                    // "XClipCornerY" becomes "XClippedCornerY".
                    if (answers.Count == 0 && group.Cases.Count > 0 && group.Cases[0].ShortDescription.Contains("ClipCorner"))
                    {
                        shortDesc = group.Cases[0].ShortDescription.Replace("ClipCorner", "ClippedCorner");
                        answers = isWindowLevel ? GetCallSizeAnswers(shortDesc, conn) : GetWindowsetCallSizeAnswers(shortDesc, conn);
                    }

                    foreach (WindowCallSizeAnswer ans in answers)
                    {
                        group.CallSizeAnswers.Add(ans);
                    }
                }
            }

            // Only window-level groups with answers are checked, since FillCallSizeAnswers builds
            // a Radius only for window-level rows.
            if (group != null && group.IsWindowLevel && group.CallSizeAnswers.Count > 0)
            {
                // this call size group might be built for radius rectangles
                // Grab the first radius dimension from all the callsize records
                WindowCallSizeAnswer firstAnswerWithARadiusDimension = null;
                foreach (var callSizeAnswer in group.CallSizeAnswers)
                {
                    // A Radius carries the width answer's ID and exists only when a target
                    // dimension value was joined, so a non-empty ID marks the first answer built
                    // for radius rectangles.
                    if (callSizeAnswer.Radius.ID != Guid.Empty)
                    {
                        firstAnswerWithARadiusDimension = callSizeAnswer;
                        break;
                    }
                }

                // Make sure all the Width/Height dimensions in this callSizeGroup
                // have WindowDimensionAnswersToTargetDimensionValue records that
                // will handle building this call size group for Radius Rectangles
                // This will check all Width/Height dimensions in this WindowCallSizeGroup

                group.UsesRadius = firstAnswerWithARadiusDimension != null &&
                                   HasWindowDimensionAnswersToTargetDimensionValueRecord(group, firstAnswerWithARadiusDimension.Radius.ID, MeasurementTypes.Radius);

                // get the first call size measurement for each dimension of this group
                // all the rest will have matching measurements to these
                group.UsesShortSide = HasWindowDimensionAnswersToTargetDimensionValueRecord(group, group.CallSizeAnswers[0].Height.ID, MeasurementTypes.ShortSide);
            }

            return group;
        }

        /// <summary>
        /// Returns the ID and name of each group that has a cross-reference row for
        /// shortDescription, or an empty list when none do. The IN subquery keeps a group from
        /// appearing twice when several of its rows match.
        /// </summary>
        public List<TormeVex.NameValue.NameID> GetCallSizeGroupsUsingCase(bool isWindowLevel, string shortDescription)
        {
            List<TormeVex.NameValue.NameID> groups = new List<NameValue.NameID>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    string groupTable = isWindowLevel ? "WindowCallSizeGroups" : "WindowsetCallSizeGroups";
                    string crossRefTable = isWindowLevel ? "WindowCallSizeGroupToShortDescription" : "WindowsetCallSizeGroupToShortDescription";

                    cmd.CommandText = "SELECT g.ID, g.Name FROM " + groupTable + " g WHERE g.ID IN (SELECT c.GroupID FROM " + crossRefTable + " c WHERE c.ShortDesc = @ShortDesc)";
                    cmd.Parameters.AddWithValue("@ShortDesc", shortDescription);
                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            groups.Add(new TormeVex.NameValue.NameID { ID = reader.GetInt32(0), Name = reader.GetString(1) });
                        }
                    }
                }
            }

            return groups;
        }

        /// <summary>
        /// Maps one cross-reference row to a case. Each NULL column gives a null template, and any
        /// other value is looked up by ID in the shared template list. The ref parameter keeps the
        /// lazily loaded list for the caller's later rows.
        /// </summary>
        private WindowCallSizeCase FillWindowCallSizeCase(SqlDataReader row, ref TemplateList templates)
        {
            if (templates == null)
            {
                templates = GetAllTemplates();
            }

            WindowCallSizeCase aCase = new WindowCallSizeCase();
            if (!DBNull.Value.Equals(row["BaseProductType"]))
            {
                // BaseProductType IDs are looked up as TemplateTypes.ProductType templates, the
                // same kind as the ProductType column.
                aCase.BaseProductType = templates.GetByID(Convert.ToInt32(row["BaseProductType"]), TemplateTypes.ProductType);
            }
            else
            {
                aCase.BaseProductType = null;
            }
            if (!DBNull.Value.Equals(row["ProductConfig"]))
            {
                aCase.ProductConfig = templates.GetByID(Convert.ToInt32(row["ProductConfig"]), TemplateTypes.ProductConfig);
            }
            else
            {
                aCase.ProductConfig = null;
            }
            if (!DBNull.Value.Equals(row["ProductType"]))
            {
                aCase.ProductType = templates.GetByID(Convert.ToInt32(row["ProductType"]), TemplateTypes.ProductType);
            }
            else
            {
                aCase.ProductType = null;
            }
            if (!DBNull.Value.Equals(row["Series"]))
            {
                aCase.Series = templates.GetByID(Convert.ToInt32(row["Series"]), TemplateTypes.Series);
            }
            else
            {
                aCase.Series = null;
            }
            // Normalizes the shape's BackendName toward a WindowTypes member name. The short
            // description built from the case can then line up with the stored answers.
            if (!DBNull.Value.Equals(row["Shape"]))
            {
                aCase.Shape = templates.GetByID(Convert.ToInt32(row["Shape"]), TemplateTypes.Shape);

                string shapeName = aCase.Shape.BackendName;
                // Worked example: "Extended Arch" gives Substring(8) = " Arch", which becomes "
                // ArchAboveSpringline" and, after spaces are removed, "ArchAboveSpringline".
                if (aCase.Shape.BackendName.StartsWith("Extended "))
                {
                    // Index 8 keeps the space after "Extended". That space goes away in the
                    // Replace below.
                    shapeName = aCase.Shape.BackendName.Substring(8);
                    shapeName += "AboveSpringline";
                }

                shapeName = shapeName.Replace(" ", "");
                // The reverse of the "ClippedCorner" fallback in GetCallSizeGroup.
                shapeName = shapeName.Replace("ClippedCorner", "ClipCorner");

                // The name is replaced only when it matches a WindowTypes member exactly, since
                // IsDefined is case-sensitive. Otherwise the BackendName read from the template is
                // kept.
                if (Enum.IsDefined(typeof(WindowTypes), shapeName))
                {
                    aCase.Shape.BackendName = Enum.Parse(typeof(WindowTypes), shapeName).ToString();
                }
            }
            else
            {
                aCase.Shape = null;
            }

            return aCase;
        }

        /// <summary>
        /// Window-level answers join width and height answers from WindowDimensionAnswers. The LEFT
        /// JOIN keeps rows that have no target dimension value, which gives a NULL
        /// WDADimensionFloatValue. That value is matched on the width answer ID and the same short
        /// description.
        /// </summary>
        private List<WindowCallSizeAnswer> GetCallSizeAnswers(string shortDescription, SqlConnection conn)
        {
            List<WindowCallSizeAnswer> answers = new List<WindowCallSizeAnswer>();

            using (SqlCommand cmd = new SqlCommand(@"SELECT 
																WDAWidth.AnswerID AS WDAWidthAnswerID, 
																WDAWidth.DisplayName AS WDAWidthDisplayName, 
																WDAWidth.FloatValue AS WDAWidthFloatValue, 
																WDAWidth.AnswerOrder AS WDAWidthAnswerOrder, 
																WDAWidth.Visible AS WDAWidthVisible, 
																WDAWidth.BackendName AS WDAWidthBackendName, 
																WDAHeight.AnswerID AS WDAHeightAnswerID, 
																WDAHeight.DisplayName AS WDAHeightDisplayName, 
																WDAHeight.FloatValue AS WDAHeightFloatValue, 
																WDAHeight.AnswerOrder AS WDAHeightAnswerOrder, 
																WDAHeight.Visible AS WDAHeightVisible, 
																WDAHeight.BackendName AS WDAHeightBackendName 
																, WDADimension.TargetDimensionFloatValue AS WDADimensionFloatValue 
                                                                , WCSA.UsesCallSizeGrid                                                             
                                                                FROM WindowCallSizeAnswers WCSA 
                                                                INNER JOIN WindowDimensionAnswers WDAWidth ON WCSA.CallWidthAnswerID = WDAWidth.AnswerID 
                                                                INNER JOIN WindowDimensionAnswers WDAHeight ON WCSA.CallHeightAnswerID = WDAHeight.AnswerID 
                                                                LEFT JOIN WindowDimensionAnswersToTargetDimensionValue WDADimension ON WDAWidth.AnswerID = WDADimension.AnswerID 
                                                                AND WCSA.ShortDescription = WDADimension.ShortDescription 
                                                                WHERE WCSA.ShortDescription = @ShortDesc", conn))
            {
                cmd.Parameters.AddWithValue("ShortDesc", shortDescription);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        FillCallSizeAnswers(reader, answers, true);
                    }
                }
            }

            return answers;
        }

        /// <summary>
        /// The windowset version reads DimensionAnswers and selects no target dimension column, so
        /// windowset answers never get a Radius.
        /// </summary>
        private List<WindowCallSizeAnswer> GetWindowsetCallSizeAnswers(string shortDescription, SqlConnection conn)
        {
            List<WindowCallSizeAnswer> answers = new List<WindowCallSizeAnswer>();

            StringBuilder SQLBuilder = new StringBuilder();

            SQLBuilder.Append("SELECT ");
            SQLBuilder.Append("WDAWidth.AnswerID AS WDAWidthAnswerID, ");
            SQLBuilder.Append("WDAWidth.DisplayName AS WDAWidthDisplayName, ");
            SQLBuilder.Append("WDAWidth.FloatValue AS WDAWidthFloatValue, ");
            SQLBuilder.Append("WDAWidth.AnswerOrder AS WDAWidthAnswerOrder, ");
            SQLBuilder.Append("WDAWidth.Visible AS WDAWidthVisible, ");
            SQLBuilder.Append("WDAWidth.BackendName AS WDAWidthBackendName, ");
            SQLBuilder.Append("WDAHeight.AnswerID AS WDAHeightAnswerID, ");
            SQLBuilder.Append("WDAHeight.DisplayName AS WDAHeightDisplayName, ");
            SQLBuilder.Append("WDAHeight.FloatValue AS WDAHeightFloatValue, ");
            SQLBuilder.Append("WDAHeight.AnswerOrder AS WDAHeightAnswerOrder, ");
            SQLBuilder.Append("WDAHeight.Visible AS WDAHeightVisible, ");
            SQLBuilder.Append("WDAHeight.BackendName AS WDAHeightBackendName ");
            SQLBuilder.Append(", WCSA.UsesCallSizeGrid ");     // for bundle call sizing case 499371
            SQLBuilder.Append("FROM WindowsetCallSizeAnswers WCSA ");
            SQLBuilder.Append("INNER JOIN DimensionAnswers WDAWidth ON WCSA.CallWidthAnswerID = WDAWidth.AnswerID ");
            SQLBuilder.Append("INNER JOIN DimensionAnswers WDAHeight ON WCSA.CallHeightAnswerID = WDAHeight.AnswerID ");
            SQLBuilder.Append("WHERE WCSA.ShortDescription = @ShortDescription");
            using (SqlCommand cmd = new SqlCommand(SQLBuilder.ToString(), conn))
            {
                cmd.Parameters.AddWithValue("@ShortDescription", shortDescription.ToString());
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Must pass false. With true, FillCallSizeAnswers would read
                        // WDADimensionFloatValue, which this query does not select, and the reader
                        // would throw IndexOutOfRangeException.
                        FillCallSizeAnswers(reader, answers, false);

                    }
                }
            }

            return answers;
        }

        /// <summary>
        /// Builds one answer from the current reader row, appends it to AnswerList and returns that
        /// same list. The column aliases must match those both answer queries select.
        /// </summary>
        private List<WindowCallSizeAnswer> FillCallSizeAnswers(SqlDataReader DataReader, List<WindowCallSizeAnswer> AnswerList, bool IsWindowLevel)
        {
            WindowCallSizeAnswer answer = new WindowCallSizeAnswer();

            // B-07868 : understand if any call sizes will be hard coded (BLOB) or parametric
            if (DataReader["UsesCallSizeGrid"] != DBNull.Value)
            {
                answer.UsesCallSizeGrid = (bool)DataReader["UsesCallSizeGrid"];
            }

            DimensionAnswerClass calHeight = new DimensionAnswerClass();
            // IDs go through ToString and the Guid constructor, so a NULL ID would fail to parse
            // and throw.
            calHeight.ID = new Guid(DataReader["WDAHeightAnswerID"].ToString());
            calHeight.DisplayName = DataReader["WDAHeightDisplayName"].ToString();
            // The column is converted to double and then narrowed to float, so very precise values
            // can lose digits.
            calHeight.FloatValue = (float)Convert.ToDouble(DataReader["WDAHeightFloatValue"]);
            calHeight.Order = int.Parse(DataReader["WDAHeightAnswerOrder"].ToString());
            // Visible is true only when the column's text is exactly "1", for example an integer
            // 1.
            calHeight.Visible = DataReader["WDAHeightVisible"].ToString().Equals("1") ? true : false;
            calHeight.BackendName = DataReader["WDAHeightBackendName"].ToString();

            answer.Height = calHeight;

            DimensionAnswerClass calWidth = new DimensionAnswerClass();
            calWidth.ID = new Guid(DataReader["WDAWidthAnswerID"].ToString());
            calWidth.DisplayName = DataReader["WDAWidthDisplayName"].ToString();
            calWidth.FloatValue = (float)Convert.ToDouble(DataReader["WDAWidthFloatValue"]);
            calWidth.Order = int.Parse(DataReader["WDAWidthAnswerOrder"].ToString());
            calWidth.Visible = DataReader["WDAWidthVisible"].ToString().Equals("1") ? true : false;
            calWidth.BackendName = DataReader["WDAWidthBackendName"].ToString();

            answer.Width = calWidth;

            // For window-level rows that have a target value, the Radius copies the width answer's
            // ID, name, order, visibility and backend name but takes its FloatValue from the
            // target. For example, a width of 36 with a target of 18 gives a Radius of 18 under
            // the width answer's ID.
            if (IsWindowLevel && DataReader["WDADimensionFloatValue"] != DBNull.Value)
            {
                DimensionAnswerClass calRadius = new DimensionAnswerClass();
                calRadius.ID = new Guid(DataReader["WDAWidthAnswerID"].ToString());
                calRadius.DisplayName = DataReader["WDAWidthDisplayName"].ToString();
                calRadius.FloatValue = (float)Convert.ToDouble(DataReader["WDADimensionFloatValue"]);
                calRadius.Order = int.Parse(DataReader["WDAWidthAnswerOrder"].ToString());
                calRadius.Visible = DataReader["WDAWidthVisible"].ToString().Equals("1") ? true : false;
                calRadius.BackendName = DataReader["WDAWidthBackendName"].ToString();

                answer.Radius = calRadius;
            }

            AnswerList.Add(answer);

            return AnswerList;
        }

        /// <summary>
        /// After a template is renamed, finds the cross-reference rows that use it and rebuilds
        /// each case so its ShortDescription reflects the current template names. It then rewrites
        /// the old description to the new one in each table keyed by short description. Template
        /// types not listed return without touching the database.
        /// </summary>
        private void FixCallSizesAfterTemplateNameChange(Template template)
        {
            string sql;
            switch (template.Type)
            {
                case TemplateTypes.BaseProductType:
                    sql = "SELECT * FROM WindowCallSizeGroupToShortDescription WHERE BaseProductType = @TemplateID";
                    break;
                case TemplateTypes.ProductConfig:
                    sql = "SELECT * FROM WindowCallSizeGroupToShortDescription WHERE ProductConfig = @TemplateID";
                    break;
                case TemplateTypes.ProductType:
                    // ProductType also matches BaseProductType because both columns hold
                    // ProductType template IDs, as the lookups in FillWindowCallSizeCase show.
                    sql = "SELECT * FROM WindowCallSizeGroupToShortDescription WHERE ProductType = @TemplateID OR BaseProductType = @TemplateID";
                    break;
                case TemplateTypes.Series:
                    sql = "SELECT * FROM WindowCallSizeGroupToShortDescription WHERE Series = @TemplateID";
                    break;
                case TemplateTypes.Shape:
                    sql = "SELECT * FROM WindowCallSizeGroupToShortDescription WHERE Shape = @TemplateID";
                    break;
                default:
                    return;
            }

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                // Every row is gathered before any update runs, because the updates reuse this
                // connection and the reader must be closed first.
                List<Tuple<WindowCallSizeCase, string>> cases = new List<Tuple<WindowCallSizeCase, string>>();

                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.Parameters.AddWithValue("@TemplateID", template.ID);
                    cmd.CommandText = sql;

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        TemplateList templates = null;
                        while (reader.Read())
                        {
                            WindowCallSizeCase callSizeCase = FillWindowCallSizeCase(reader, ref templates);
                            // The old description comes from the stored row, and the new one comes
                            // from the rebuilt case.
                            string oldShortDesc = (string)reader["ShortDesc"];

                            cases.Add(new Tuple<WindowCallSizeCase, string>(callSizeCase, oldShortDesc));
                        }
                    }
                }

                foreach (Tuple<WindowCallSizeCase, string> aCase in cases)
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // The same old-to-new pair is applied to every table, so rows linked only
                        // by short description stay linked. When two rows give the same pair, the
                        // second update finds nothing left to change.
                        cmd.Parameters.AddWithValue("@OldShortDesc", aCase.Item2);
                        cmd.Parameters.AddWithValue("@NewShortDesc", aCase.Item1.ShortDescription);

                        cmd.CommandText = "UPDATE WindowCallSizeGroupToShortDescription SET ShortDesc = @NewShortDesc WHERE ShortDesc = @OldShortDesc ; " +
                            "UPDATE WindowCallSizeAnswers SET ShortDescription = @NewShortDesc WHERE ShortDescription = @OldShortDesc ; " +
                            "UPDATE WindowDimensionAnswersToTargetDimensionValue SET ShortDescription = @NewShortDesc WHERE ShortDescription = @OldShortDesc; " +
                            "UPDATE WindowDimensionAnswersToTargetDimensionValue SET ShortDescription = @NewShortDesc WHERE ShortDescription = @OldShortDesc";

                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }

        /// <summary>
        /// Copies a template's new display name into the name columns of BOM_ShortDescID that store
        /// it beside the template ID. Types not listed leave sql empty, so nothing runs.
        /// </summary>
        private void FixBOMAfterTemplateDisplayNameChange(Template template)
        {
            string sql = string.Empty;
            switch (template.Type)
            {
                case TemplateTypes.Series:
                    sql = "UPDATE BOM_ShortDescID Set sd_Series = @NewDisplayName WHERE sd_SeriesID = @TemplateID";
                    break;
                case TemplateTypes.ProductType:
                    // ProductType templates can appear in either the product type or the base
                    // product type columns, so both are updated.
                    sql = "UPDATE BOM_ShortDescID Set sd_ProductType = @NewDisplayName WHERE sd_ProductTypeID = @TemplateID; " +
                        "UPDATE BOM_ShortDescID Set sd_BaseProductType = @NewDisplayName WHERE sd_BaseProductTypeID = @TemplateID";
                    break;
                case TemplateTypes.Shape:
                    sql = "UPDATE BOM_ShortDescID Set sd_Shape = @NewDisplayName WHERE sd_ShapeID = @TemplateID";
                    break;
                case TemplateTypes.ProductConfig:
                    sql = "UPDATE BOM_ShortDescID Set sd_ProductConfiguration = @NewDisplayName WHERE sd_ProductConfigurationID = @TemplateID";
                    break;
                case TemplateTypes.SubUnitType:
                    sql = "UPDATE BOM_ShortDescID Set sd_SubUnitType = @NewDisplayName WHERE sd_SubUnitTypeID = @TemplateID";
                    break;

            }

            if (sql != string.Empty)
            {
                using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
                {
                    conn.Open();

                    SqlCommand cmd = conn.CreateCommand();
                    cmd.Parameters.AddWithValue("@NewDisplayName", template.DisplayName);
                    cmd.Parameters.AddWithValue("@TemplateID", template.ID);
                    cmd.CommandText = sql;

                    cmd.ExecuteNonQuery();
                }
            }

        }

        /// <summary>
        /// Collects dimension IDs from both GetCallSizeDimensionIDs calls. It then returns each
        /// answer linked to any of those dimensions once, keeping the first copy read.
        /// </summary>
        public List<DimensionAnswerClass> GetCallSizeDimensionAnswers(bool isWindowLevel)
        {
            // first get the list of dimensions that are used by call size groups
            List<Guid> dimensionIDs = GetCallSizeDimensionIDs(isWindowLevel, true);
            dimensionIDs.AddRange(GetCallSizeDimensionIDs(isWindowLevel, false));

            List<DimensionAnswerClass> answers = new List<DimensionAnswerClass>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    string answerTable = isWindowLevel ? "WindowDimensionAnswers" : "DimensionAnswers";
                    string crossRefTable = isWindowLevel ? "WindowDimensionsToDimensionAnswers" : "DimensionsToDimensionAnswers";
                    cmd.CommandText = "select AnswerID, DisplayName, FloatValue, AnswerOrder, Visible, BackendName from " + answerTable + " where AnswerID in (select AnswerID from " + crossRefTable + " where DimensionID = @DimensionID)";

                    // One typed parameter is created once and its value reset per dimension. Each
                    // reader is disposed before the next ExecuteReader.
                    SqlParameter dimensionIdParam = cmd.Parameters.Add("@DimensionID", SqlDbType.UniqueIdentifier);
                    foreach (Guid dimensionId in dimensionIDs)
                    {
                        dimensionIdParam.Value = dimensionId;
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                DimensionAnswerClass answer = new DimensionAnswerClass();
                                answer.ID = reader.GetGuid(0);
                                answer.DisplayName = reader.GetString(1);
                                answer.FloatValue = (float)reader.GetDouble(2);
                                answer.Order = reader.GetInt32(3);
                                // Visible is read as an integer here, the same value
                                // FillCallSizeAnswers compares with "1".
                                answer.Visible = reader.GetInt32(4) == 1;
                                answer.BackendName = reader.GetString(5);

                                // An answer shared by several dimensions is kept only once,
                                // matched by ID.
                                if (!answers.Any(x => x.ID == answer.ID))
                                {
                                    answers.Add(answer);
                                }
                            }
                        }
                    }
                }
            }

            return answers;
        }

        /// <summary>
        /// Counts how often each answer is used as a call height or width. UNION ALL keeps
        /// duplicates, so a row whose height and width share answer A counts A twice. Answers never
        /// used do not appear.
        /// </summary>
        public List<Tuple<Guid, int>> GetDimensionAnswersUsedByCallSizeGroups(bool isWindowLevel)
        {
            List<Tuple<Guid, int>> answerIDsUsageList = new List<Tuple<Guid, int>>();

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();

                using (SqlCommand cmd = conn.CreateCommand())
                {
                    string keyDefsTable = isWindowLevel ? "WindowCallSizeAnswers" : "WindowsetCallSizeAnswers";
                    cmd.CommandText = "select csa.AnswerID, count(*) as UseCount " +
                        "from ( " +
                        "select CallHeightAnswerID as AnswerID from " + keyDefsTable + " " +
                        "union all " +
                        "select CallWidthAnswerID as AnswerID from " + keyDefsTable + ") csa " +
                        "group by csa.AnswerID";

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            answerIDsUsageList.Add(new Tuple<Guid, int>(reader.GetGuid(0), reader.GetInt32(1)));
                        }
                    }
                }
            }

            return answerIDsUsageList;
        }

        /// <summary>
        /// Generates a new ID when the answer has none and writes it back onto the answer, so the
        /// caller can see the inserted ID.
        /// </summary>
        public void AddDimensionAnswer(bool isWindowLevel, DimensionAnswerClass answer)
        {
            if (answer.ID == Guid.Empty)
            {
                answer.ID = Guid.NewGuid();
            }

            using (SqlConnection conn = new SqlConnection(m_sPPlusConnectionString))
            {
                conn.Open();
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    string tableName = isWindowLevel ? "WindowDimensionAnswers" : "DimensionAnswers";
                    cmd.CommandText = "INSERT INTO " + tableName + " (AnswerID, DisplayName, FloatValue, AnswerOrder, Visible, BackendName) " +
                        "VALUES (@AnswerID, @DisplayName, @FloatValue, @AnswerOrder, @Visible, @BackendName)";

                    cmd.Parameters.AddWithValue("@AnswerID", answer.ID);
                    cmd.Parameters.AddWithValue("@DisplayName", answer.DisplayName);
                    // Typed explicitly as SQL float and given a double. AddWithValue would infer
                    // SQL real from a C# float.
                    cmd.Parameters.Add("@FloatValue", SqlDbType.Float).Value = (double)answer.FloatValue;
                    cmd.Parameters.AddWithValue("@AnswerOrder", answer.Order);
                    cmd.Parameters.AddWithValue("@Visible", answer.Visible.ToBit());
                    cmd.Parameters.AddWithValue("@BackendName", answer.BackendName);

                    cmd.ExecuteNonQuery();
                }
            }
        }
    }

}
