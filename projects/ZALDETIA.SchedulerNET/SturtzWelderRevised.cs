/*
 * Builds a fixed-width welder file for one batch and machine from a SQL query over quotes, work
 * orders, assembly instances and part instructions. CreateOutputFile(CreateOutputFileParameters)
 * gets the batch's assemblies through DataAccess and hands them to the private overload. That
 * overload works out the schedule name and batch number, runs GetData, turns each row into one
 * line through IntegrationBuilder and writes it under a name made by MakeFileName.
 * IntegrationConfiguration, filled through the ConfigXML setter, supplies per-schedule instruction
 * names for the query and the file-name options; without it the built-in defaults apply.
 * DataAccess must be set before a file is created, and a copy goes to the second path when it
 * resolves to a different file.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.IO;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    #region class SturtzWelderRevised

    /// <summary>
    /// Implements both integration interfaces over a single IntegrationConfiguration instance. That
    /// instance keeps whatever each ConfigXML assignment loads for the whole life of the object.
    /// </summary>
    internal class SturtzWelderRevised : ICreateMachineIntegrationFile, ICreateMachineIntegrationFile2
    {
        #region Members

        /// <summary>
        /// Starts with only the built-in default instruction names; each non-null ConfigXML
        /// assignment adds to it.
        /// </summary>
        private IntegrationConfiguration m_oConfig = new IntegrationConfiguration();

        #endregion

        #region Constructor

        public SturtzWelderRevised()
        {
            // Both output paths start as empty strings so the length checks in the private
            // CreateOutputFile work when no path is assigned. A path set to null later makes that
            // method return false through its catch.
            DefaultFileName1 = "SturtzWelderRevised.DAT";
            DefaultFileName2 = string.Empty;
            OutputFilePath1 = string.Empty;
            OutputFilePath2 = string.Empty;
        }

        #endregion

        #region ICreateMachineIntegrationFile Members

        public XmlNode ConfigXML
        {
            set
            {
                // A null node is ignored. Otherwise the node is merged into the existing
                // configuration, so schedules loaded by an earlier assignment keep their values.
                if (value != null)
                    m_oConfig.LoadXmlNode(value);
            }
        }

        public View.ViewTypes CurrentViewType
        {
            get;
            set;
        }

        public BaseDataAccess DataAccess
        {
            get;
            set;
        }

        public string DefaultFileName1
        {
            get;
            set;
        }

        public string DefaultFileName2
        {
            get;
            set;
        }

        public string OutputFilePath1
        {
            get;
            set;
        }

        public string OutputFilePath2
        {
            get;
            set;
        }

        public bool UseView
        {
            get;
            set;
        }
        
        public bool CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs)
        {
            throw new NotImplementedException("CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs) is not implemented by this integration.");
        }


        public bool CreateOutputFile(CreateOutputFileParameters parameters)
        {
            int batchID = parameters.BatchID;
            int machineID = parameters.MachineID;
            List<string> viewData = parameters.ViewData;
            
            // When a view is in use but no view data is given, nothing is queried or written and
            // the method still returns true. Otherwise the result comes from the private overload.
            if (viewData.Count > 0 || !UseView)
            {
                List<AssemblyBatch> batchOrders = DataAccess.GetAssemblyIDsForMachineAndBatch(batchID, machineID, viewData, CurrentViewType);
                return CreateOutputFile(batchID, machineID, batchOrders,viewData);
            }
            return true;
        }

        #endregion

        #region ICreateMachineIntegrationFile2 Members

        /// <summary>
        /// Forwards batch, machine and view data to the parameter-based overload, which reads the
        /// batch's assemblies itself through DataAccess.
        /// </summary>
        public bool CreateOutputFile(int batchID, int machineID, List<string> batchOrders, List<string> viewData)
        {
            return this.CreateOutputFile(new CreateOutputFileParameters
            {
                BatchID = batchID,
                MachineID = machineID,
                ViewData =viewData
            });
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Creates the output file for the given batch.
        /// </summary>
        /// <param name="batchID">The batch to create the integration file for.</param>
        /// <param name="machineID">The ID of the machine that the integration file is being made for.</param>
        /// <param name="batchOrders">The assemblies to include in the integration file.</param>
        /// <param name="oViewData">The view data of the batch.</param>
        private bool CreateOutputFile(int batchID, int machineID, List<AssemblyBatch> batchOrders, List<string> oViewData)
        {
            // Every step runs inside this try, so any exception ends in false instead of
            // propagating. This includes a database error, an empty batchOrders list at
            // batchOrders[0], a null output path or a file I/O failure.
            try
            {
                // No output paths. 
                if (OutputFilePath1.Length == 0 && OutputFilePath2.Length == 0)
                    return false;


                // all work orders should be for the same schedule, encoded as such
                // having any work order will give us the schedule name.
                string scheduleName = DataAccess.GetMasterSchedule(batchOrders[0].MasterScheduleID).Name;
                // GetParentBatchNumber returns an empty string, not null, when its query finds
                // nothing, and that is what the check below tests.
                string batchNumber = GetParentBatchNumber(batchID);

                // if there is no parent, just use the child.
                if (string.IsNullOrEmpty(batchNumber))
                {
                    batchNumber = batchOrders[0].BatchNumber;
                }
                // GetData returns null when the query has no rows. In that case no file is written
                // or copied, and the method still returns true.
                DataTable orderData = GetData(batchOrders, scheduleName, batchID, machineID);

                if (orderData != null)
                {

                    StringBuilder builder = new StringBuilder();
                    IntegrationBuilder integrationBuilder = new IntegrationBuilder();

                    foreach (DataRow row in orderData.Rows)
                    {
                        // AppendLine ends every record with Environment.NewLine, the last one
                        // included.
                        builder.AppendLine(integrationBuilder.MakeIntegrationString(row));
                    }

                    // The first path is used when it is non-empty, otherwise the second. When only
                    // the second is set, the copy step below computes the same name again, and the
                    // full-path comparison skips the copy.
                    string fileName = MakeFileName(OutputFilePath1.Length > 0 ? OutputFilePath1 : OutputFilePath2, scheduleName, batchNumber);
                    FileInfo fileInfo = new FileInfo(fileName);
                    // CreateText creates or overwrites the file, and the using block closes it
                    // before File.Exists and File.Copy look at it.
                    using (TextWriter writer = fileInfo.CreateText())
                    {
                        writer.Write(builder);
                    }

                    // if file output allowed in second location..write the file again to the alternate location
                    if ((File.Exists(fileName)) && OutputFilePath1 != OutputFilePath2 && OutputFilePath2.Trim().Length > 0)
                    {
                        string secondFileName = MakeFileName(OutputFilePath2, scheduleName, batchNumber);
                        // Full paths are compared ignoring case, because a rooted override file
                        // name or an equivalent path spelling can make both names point at one
                        // file, and copying a file onto itself fails.
                        if (!string.Equals(Path.GetFullPath(fileName), Path.GetFullPath(secondFileName), StringComparison.OrdinalIgnoreCase))
                            File.Copy(fileName, secondFileName, true);
                    }
                    
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Retrieves the Weld data.
        /// </summary>
        DataTable GetData(List<AssemblyBatch> batchOrders, string scheduleName, int batchID, int machineID)
        {

            // Returns one row per part sequence of the listed assembly instances whose part
            // carries the profile instruction; parts without it are left out. Width, height and
            // color come from optional instructions and are DBNull when absent. All four
            // instruction names are query parameters taken from the schedule's configuration.
            StringBuilder sql = new StringBuilder();
            sql.AppendLine(@"SELECT Width.InstructionValue         AS Width ");
            sql.AppendLine(@"     , Height.InstructionValue        AS Height ");
            sql.AppendLine(@"     , Color.InstructionValue         AS Color ");
            sql.AppendLine(@"     , Profile.InstructionValue       AS Profile ");
            sql.AppendLine(@"     , AI.Bin                         AS Bin ");
            sql.AppendLine(@"     , AI.Cart                        AS Cart ");
            sql.AppendLine(@"     , Q.QuoteNumber                  AS QuoteNumber ");
            sql.AppendLine(@"     , WO.WorkOrderNumber             AS WorkOrderNumber ");
            sql.AppendLine(@"     , LiQuantity.QuantityReleased    AS Quantity ");
            sql.AppendLine(@"FROM Quotes Q WITH (NOLOCK) ");
            sql.AppendLine(@"  INNER JOIN LineItemMaster LIM WITH(NOLOCK)                      ON Q.QuoteID = LIM.QuoteID ");
            sql.AppendLine(@"  INNER JOIN LineItems LI WITH(NOLOCK)                            ON LIM.LineItemMasterID = LI.LineItemMasterID ");
            sql.AppendLine(@"  INNER JOIN WorkOrders WO WITH(NOLOCK)                           ON WO.LineItemID = LI.LineItemID ");
            sql.AppendLine(@"  INNER JOIN AssemblyInstances AI WITH(NOLOCK)                    ON WO.WorkOrderID = AI.WorkOrderID ");
            sql.AppendLine(@"  INNER JOIN PartSequences PS WITH (NOLOCK)                       ON PS.AssemblyInstanceID = AI.AssemblyInstanceID ");
            sql.AppendLine(@"  INNER JOIN Parts P WITH (NOLOCK)                                ON P.PartID = PS.PartID ");
            sql.AppendLine(@"  INNER JOIN PartInstructions Profile WITH (NOLOCK)          ON Profile.PartID = P.PartID AND Profile.Name = @WeldProfile ");
            sql.AppendLine(@"  LEFT OUTER JOIN PartInstructions Width WITH (NOLOCK)            ON Width.PartID   = P.PartID AND Width.Name   = @WeldWidth ");
            sql.AppendLine(@"  LEFT OUTER JOIN PartInstructions Height WITH (NOLOCK)           ON Height.PartID  = P.PartID AND Height.Name  = @WeldHeight ");
            sql.AppendLine(@"  LEFT OUTER JOIN PartInstructions Color WITH (NOLOCK)            ON Color.PartID   = P.PartID AND Color.Name   = @WeldColor ");
            sql.AppendLine(@"  LEFT OUTER JOIN ");
            // QuantityReleased counts the distinct work order numbers per line item among the
            // assemblies assigned to this batch. For example, a line item with three such work
            // orders shows 3 on each of its rows.
            sql.AppendLine(@"    ( SELECT  LI.LineItemID, COUNT(DISTINCT WO.WorkOrderNumber) AS QuantityReleased ");
            sql.AppendLine(@"      FROM     PartSequences PS WITH (NOLOCK) ");
            sql.AppendLine(@"          INNER JOIN Parts P WITH (NOLOCK)                          ON P.PartID = PS.PartID ");
            sql.AppendLine(@"          INNER JOIN AssemblyInstances AI WITH (NOLOCK)             ON AI.AssemblyInstanceID = PS.AssemblyInstanceID ");
            sql.AppendLine(@"          INNER JOIN AssembliesToMasterSchedules ATMS WITH (NOLOCK) ON ATMS.AssemblyInstanceID = AI.AssemblyInstanceID ");
            sql.AppendLine(@"          INNER JOIN WorkOrders WO WITH(NOLOCK)                     ON AI.WorkOrderID = WO.WorkOrderID ");
            sql.AppendLine(@"          INNER JOIN LineItems LI WITH (NOLOCK)                     ON LI.LineItemID = WO.LineItemID ");
            sql.AppendLine(@"      WHERE    ATMS.BatchID = @BatchID ");
            sql.AppendLine(@"      GROUP BY LI.LineItemID ) AS LiQuantity ON LI.LineItemID = LiQuantity.LineItemID ");

            // The id list is written into the SQL text from MakeCommaDelimitedList, which gives
            // the AssemblySequenceID of each entry as digits separated by commas.
            sql.AppendLine(@" WHERE  AI.AssemblyInstanceID IN ( " + MakeCommaDelimitedList(batchOrders, false) + " ) ");
            // SortByLineNumber orders rows by quote, line number and part code. Otherwise they are
            // ordered by quote, line item master id and line item id. The file lines follow this
            // order.
            if (m_oConfig.SortByLineNumber)
            {
                sql.AppendLine(@" ORDER BY Q.QuoteNumber, LIM.LineNumber, P.Code ");
            }
            else
            {
                sql.AppendLine(@" ORDER BY Q.QuoteNumber, LIM.LineItemMasterId, LI.LineItemId ");
            }

            DataTable retVal = new DataTable();

            using (SqlConnection conn = new SqlConnection(DataAccess.SchedulerConfiguration.FENMEROConnectionString))
            {
                using (SqlCommand command = new SqlCommand(sql.ToString(), conn))
                {
                    // Each name is looked up in the schedule's own entry, then in All, then in the
                    // defaults, so different schedules can read different part instructions with
                    // the same query.
                    command.Parameters.AddWithValue("@WeldWidth", m_oConfig.GetScheduleDependentConfigValue(scheduleName, IntegrationConfiguration.CONFIG_WELD_WIDTH));
                    command.Parameters.AddWithValue("@WeldHeight", m_oConfig.GetScheduleDependentConfigValue(scheduleName, IntegrationConfiguration.CONFIG_WELD_HEIGHT));
                    command.Parameters.AddWithValue("@WeldColor", m_oConfig.GetScheduleDependentConfigValue(scheduleName, IntegrationConfiguration.CONFIG_WELD_COLOR));
                    command.Parameters.AddWithValue("@WeldProfile", m_oConfig.GetScheduleDependentConfigValue(scheduleName, IntegrationConfiguration.CONFIG_WELD_PROFILE));
                    command.Parameters.AddWithValue("@BatchID", batchID);

                    using (SqlDataAdapter adapter = new SqlDataAdapter(command))
                    {
                        // Fill opens and closes the connection itself, because it is handed a
                        // closed connection.
                        adapter.SelectCommand.CommandTimeout = DataAccess.SchedulerConfiguration.CommandTimeOut;
                        adapter.Fill(retVal);
                    }
                }
            }

            // An empty result becomes null, which the caller treats as nothing to write.
            if (retVal.Rows.Count > 0)
                return retVal;

            return null;
        }
        /// <summary>
        /// Finds the smallest AssemblyID among the assembly instances in the batch, then the
        /// instances of that assembly's parent assembly, and returns the name of a batch one of
        /// those instances is scheduled in. Without a parent or such a batch, it returns an empty
        /// string. When several rows match, ExecuteScalar takes the first, and the query has no
        /// ORDER BY to decide which row that is.
        /// </summary>
        string GetParentBatchNumber(int batchID)
        {
            string retVal = string.Empty;

            StringBuilder sql = new StringBuilder();

            sql.AppendLine(@"SELECT BA.Name  ");
            sql.AppendLine(@"FROM Assemblies CA WITH (NOLOCK) ");
            sql.AppendLine(@"  INNER JOIN AssemblyInstances AI WITH(NOLOCK)                      ON CA.ParentAssemblyID = AI.AssemblyID ");
            sql.AppendLine(@"  INNER JOIN AssembliesToMasterSchedules AM WITH(NOLOCK)            ON AM.AssemblyInstanceID = AI.AssemblyInstanceID ");
            sql.AppendLine(@"  INNER JOIN Batches BA WITH(NOLOCK)                                ON BA.BatchID = AM.BatchID ");
            sql.AppendLine(@"  WHERE CA.AssemblyID = ");
            sql.AppendLine(@"    ( SELECT  MIN(AssemblyId) ");
            sql.AppendLine(@"      FROM     AssemblyInstances AI1  WITH (NOLOCK) ");
            sql.AppendLine(@"          INNER JOIN AssembliesToMasterSchedules AM1 WITH (NOLOCK)  ON AI1.AssemblyInstanceID = AM1.AssemblyInstanceID ");
            sql.AppendLine(@"          INNER JOIN Batches BA1 WITH (NOLOCK)                      ON AM1.BatchID = BA1.BatchID ");
            sql.AppendLine(@"      WHERE    BA1.BatchID = @BatchID )");

            using (SqlConnection conn = new SqlConnection(DataAccess.SchedulerConfiguration.FENMEROConnectionString))
            {
                using (SqlCommand command = new SqlCommand(sql.ToString(), conn))
                {
                    command.Parameters.AddWithValue("@BatchID", batchID);
                    // ExecuteScalar needs an open connection, unlike the adapter used in GetData.
                    command.Connection.Open();
                    object result = command.ExecuteScalar();

                    // A null result means no row was found; DBNull means the batch name was NULL.
                    // Both leave the empty string.
                    if (result != null && result != DBNull.Value)
                    {
                        retVal = result.ToString();
                    }
                    command.Connection.Close();
                }
            }

            return retVal;
        }

        /// <summary>
        /// Create a comma delimited list string.
        /// </summary>
        /// <param name="batchOrders">The List of data items to create the string.</param>
        /// <param name="Quote">Should the list items be surround by quotes.</param>
        /// <returns>A comma delimited string of the given list items.</returns>
        private string MakeCommaDelimitedList(List<AssemblyBatch> batchOrders, bool Quote)
        {
            // Joins the AssemblySequenceID of each entry with commas and no spaces: 5 and 9 give
            // "5,9", or "'5','9'" when Quote is true. An empty list gives an empty string.
            StringBuilder builder = new StringBuilder();

            foreach (AssemblyBatch current in batchOrders)
            {
                string temp = current.AssemblySequenceID.ToString();

                if (Quote) temp = "'" + temp + "'";

                if (builder.Length == 0)
                    builder.Append(temp);
                else
                    builder.Append("," + temp);
            }
            return builder.ToString();
        }

        /// <summary>
        /// Creates the file name used based on the path and some options from the configuration.
        /// </summary>
        /// <param name="path">The path specified in the machine configuration.</param>
        /// <param name="scheduleName">The name of the schedule for the integration.</param>
        private string MakeFileName(string path, string scheduleName, string batchNumber)
        {
            // Without an override, the configured path passes through unchanged apart from the
            // suffix added at the end.
            string result = path;

            // the config can optionally override the filename in the path
            if (!string.IsNullOrEmpty(m_oConfig.OverrideFilename))
            {
                // can just have a filename in ther, or a full path + filename
                result = m_oConfig.OverrideFilename;
                // A relative override is placed in the folder of the configured path, so "sturtz"
                // with "C:\out\weld.dat" gives "C:\out\sturtz". A rooted override keeps its own
                // folder.
                if (!Path.IsPathRooted(m_oConfig.OverrideFilename))
                {
                    result = Path.Combine(Path.GetDirectoryName(path), m_oConfig.OverrideFilename);
                }

                // if the file name in the config file had no extension, now give it the one from the path
                if (!Path.HasExtension(result))
                {
                    // The override then takes the path's extension, giving "C:\out\sturtz.dat". An
                    // override that already has an extension keeps it.
                    result = Path.ChangeExtension(result, Path.GetExtension(path));
                }
            }

            // The override and the plain path both receive the schedule and batch suffix when that
            // option is on.
            return AppendAdditionalInformationToFilename(result, scheduleName, batchNumber);

        }

        /// <summary>
        /// Appends number and date information to the filename to make it unique.
        /// </summary>
        /// <param name="fileName">The file name to append information to. Filename needs it's extension.</param>
        /// <param name="scheduleName">The name of the schedule to appened to the file. </param>
        private string AppendAdditionalInformationToFilename(string fileName, string scheduleName, string batchNumber)
        {
            // the output file may have a path + filename or just a filename
            string pathName = Path.GetDirectoryName(fileName);
            string file = Path.GetFileNameWithoutExtension(fileName);
            string extension = Path.GetExtension(fileName);

            // With the default AppendBatchInformationToFileName of true, "sturtz.dat" for schedule
            // "Line A" and batch "B12" becomes "sturtz_LineA_B12.dat" once MakeSafeFilename
            // removes the space.
            if (m_oConfig.AppendBatchInformationToFileName)
            {
                file = MakeSafeFilename(string.Format("{0}_{1}_{2}{3}", file, scheduleName, batchNumber, extension));
            }
            else
            {
                file = MakeSafeFilename(string.Format("{0}{1}", file, extension));
            }

            // Path.GetDirectoryName gives an empty string for a bare file name, and Path.Combine
            // then returns the file name alone, which FileInfo resolves against the current
            // directory.
            return Path.Combine(pathName, file);
        }

        /// <summary>
        /// Strips out spaces and characters that are invalid in a file name.
        /// </summary>
        /// <param name="filename">The filename that needs to be safe.</param>
        private string MakeSafeFilename(string filename)
        {
            // Removes every space and every character listed by Path.GetInvalidFileNameChars,
            // which includes the slash. So a schedule named "A/B" contributes "AB", while the dot
            // before the extension is kept.
            string retVal = filename.Replace(" ", "");

            foreach (char chareachar in Path.GetInvalidFileNameChars())
            {
                retVal = retVal.Replace(chareachar.ToString(), "");
            }

            return retVal;
        }

        #endregion

        #region class IntegrationBuilder
        /// <summary>
        /// Turns one GetData row into a fixed-width line, field by field in FIELDS order, and ends
        /// it with F0.
        /// </summary>
        internal class IntegrationBuilder
        {
            /// <summary>
            /// Pairs a result column with its flag and field width. Every GetField overload returns
            /// the flag followed by exactly Length characters, or the flag alone when Length is not
            /// positive.
            /// </summary>
            private struct FieldInfo
            {
                public int Length;
                public string Column;
                public string Flag;

                public FieldInfo(string column, string flag, int length)
                {
                    this.Column = column;
                    this.Flag = flag;
                    this.Length = length;
                }


                public string GetField()
                {
                    // A missing value becomes the flag plus Length spaces, so the line keeps its
                    // width. FIELD_DONE, with a Length of -1, yields the flag alone.
                    if (Length > 0)
                        return Flag + "".PadRight(Length);
                    else
                        return Flag;
                }
                public string GetField(string data)
                {
                    // Text is right-aligned with spaces and cut to Length, keeping the leftmost
                    // characters. "WO123" in the 10-wide K field gives "     WO123", and
                    // "ABCDEFGHIJKL" gives "ABCDEFGHIJ".
                    return Flag + this.MakeFixedLengthField(Length, ' ', true, data);
                }
                public string GetField(int data)
                {
                    // Numbers are left-aligned and filled with zeros on the right, so 12 in a
                    // width of 4 gives "1200".
                    return Flag + this.MakeFixedLengthField(Length, '0', false, data.ToString());
                }
                public string GetField(float data)
                {
                    return Flag + this.MakeFixedLengthField(Length, '0', false, data.ToString());
                }
                private string MakeFixedLengthField(int length, char pad, bool padLeft, string input)
                {
                    // Either branch cuts to the first length characters. A negative length throws
                    // in PadLeft or PadRight, and FIELD_DONE is passed only to the parameterless
                    // GetField.
                    if (padLeft)
                        return input.PadLeft(length, pad).Substring(0, length);
                    else
                        return input.PadRight(length, pad).Substring(0, length);
                }
            }

            /// <summary>
            /// Field widths are K 10, P 5, T 2, N 4, A 3, X 5 and Y 5, in line order. X takes the
            /// Height column and Y the Width column, and every column named here must be in the
            /// GetData result.
            /// </summary>
            static FieldInfo[] FIELDS = new FieldInfo[] 
            {
                new FieldInfo("WorkOrderNumber",    "K",10),
                new FieldInfo("Profile",            "P", 5),
                new FieldInfo("Color",              "T", 2),
                new FieldInfo("Bin",                "N", 4),
                new FieldInfo("Quantity",           "A", 3),
                new FieldInfo("Height",             "X", 5),
                new FieldInfo("Width",              "Y", 5),
            };

            /// <summary>
            /// The -1 length makes GetField return just "F0", which closes each line.
            /// </summary>
            static FieldInfo FIELD_DONE = new FieldInfo(null, "F0", -1);

            public IntegrationBuilder()
            {
            }

            public string MakeIntegrationString(DataRow row)
            {
                StringBuilder builder = new StringBuilder();
                foreach (FieldInfo field in FIELDS)
                {
                    // Every value, whatever its SQL type, goes through the string overload, so Bin
                    // and Quantity are also right-aligned with spaces. DBNull gives a blank field
                    // of full width.
                    object result = row[field.Column];
                    if (result != null && result != DBNull.Value)
                        builder.Append(field.GetField(result.ToString()));
                    else
                        builder.Append(field.GetField());
                    }
                builder.Append(FIELD_DONE.GetField());

                return builder.ToString();
            }
        }
        #endregion

        #region IntegrationConfiguration Class

        /// <summary>
        /// This is a utily class for inspecting the configuration of the integration.
        /// 
        /// This call is specialized to solve the weird "one configuration across all schedules" problem.
        /// </summary>
        internal class IntegrationConfiguration
        {
            #region Pubilc Properties

            /// <summary>
            /// Set to true by the constructor. LoadXmlNode changes it only when the attribute is
            /// present and not blank.
            /// </summary>
            public bool AppendBatchInformationToFileName
            {
                get;
                private set;
            }

            /// <summary>
            /// Null until LoadXmlNode finds a non-blank OverrideFileName attribute. MakeFileName
            /// uses it in place of the configured file name.
            /// </summary>
            public string OverrideFilename
            {
                get;
                private set;
            }

            /// <summary>
            /// False unless LoadXmlNode reads text that bool.TryParse turns into true.
            /// </summary>
            public bool SortByLineNumber
            {
                get;
                private set;
            }

            #endregion

            #region Public Constants

            /// <summary>
            /// These keys name the four instructions both in the schedule dictionaries and in the
            /// first column of CONFIG_NAMES.
            /// </summary>
            public const string CONFIG_WELD_COLOR = "Color";
            public const string CONFIG_WELD_HEIGHT = "Height";
            public const string CONFIG_WELD_PROFILE = "Profile";
            public const string CONFIG_WELD_WIDTH = "Width";
            #endregion

            #region Private Members

            /// <summary>
            /// Maps a schedule name to its key-to-instruction-name entries. The reserved names are
            /// Default, filled by the constructor, and All, used for Schedule elements without a
            /// name attribute.
            /// </summary>
            private Dictionary<string, Dictionary<string, string>> m_oConfig;

            /// <summary>
            /// Each row holds a key, the XPath of that key's attribute below a Schedule element,
            /// and the default instruction name used when no schedule supplies one.
            /// </summary>
            private static string[,] CONFIG_NAMES = new string[,]
            {
                { CONFIG_WELD_PROFILE, "Instructions/config/@Profile",  "SturtzWeldProfile" },
                { CONFIG_WELD_COLOR,   "Instructions/config/@Color",    "SturtzWeldColor" },
                { CONFIG_WELD_HEIGHT,  "Instructions/config/@Height",   "SturtzWeldHeight" },
                { CONFIG_WELD_WIDTH,   "Instructions/config/@Width",    "SturtzWeldWidth" },
            };

            #endregion 

            #region Constructors

            /// <summary>
            /// Creates a new instance of the IntegrationConfiguration object.
            /// </summary>
            public IntegrationConfiguration()
            {
                AppendBatchInformationToFileName = true;

                OverrideFilename = null;

                m_oConfig = new Dictionary<string, Dictionary<string, string>>();

                //  The default configuration (for schedules not mentioned in the configuration XML)
                //  must be loaded first, because the configuration parser may cause LoadXmlNode to be
                //  called multiple times, and certain stuff in the config gets overwritten the way
                //  the code below is structured.
                Dictionary<string, string> defaults = new Dictionary<string, string>();
                for (int i = 0; i < CONFIG_NAMES.GetLength(0); i++)
                {
                    defaults.Add(CONFIG_NAMES[i,0], CONFIG_NAMES[i,2]);
                }
                m_oConfig.Add("Default", defaults);
            }

            /// <summary>
            /// Creates a new instance of the IntegrationConfiguration object.
            /// </summary>
            public IntegrationConfiguration(XmlNode node)
                : this()
            {
                // The parameterless constructor runs first, so the Default entry exists before the
                // node is read.
                this.LoadXmlNode(node);
            }

            #endregion

            #region Public Methods

            /// <summary>
            /// True when the lookup gives a non-empty string.
            /// </summary>
            public bool ConfigHasValue(string schedule, string config)
            {
                return !string.IsNullOrEmpty(GetScheduleDependentConfigValue(schedule, config));
            }

            /// <summary>
            /// Searches the named schedule, then All, then Default, key by key. A schedule that
            /// sets only Profile therefore still gets Color from All when All has it, otherwise
            /// from Default. Because the constructor fills Default with all four keys, the four
            /// constants always find a value, which can be empty when the XML attribute is empty;
            /// other keys return null.
            /// </summary>
            public string GetScheduleDependentConfigValue(string schedule, string config)
            {
                string retVal = null;

                if (m_oConfig.ContainsKey(schedule) && m_oConfig[schedule].ContainsKey(config))
                {
                    retVal = m_oConfig[schedule][config];
                }
                else if (m_oConfig.ContainsKey("All") && m_oConfig["All"].ContainsKey(config))
                {
                    retVal = m_oConfig["All"][config];
                }
                else if (m_oConfig.ContainsKey("Default") && m_oConfig["Default"].ContainsKey(config))
                {
                    retVal = m_oConfig["Default"][config];
                }

                return retVal;
            }


            public void LoadXmlNode(XmlNode node)
            {
                // XPaths starting with // search the whole document the node belongs to, not only
                // its descendants. A blank OverrideFileName leaves any earlier value in place.
                if (node.SelectSingleNode("//SturtzWelderRevised/config/@OverrideFileName") != null)
                {
                    string temp = node.SelectSingleNode("//SturtzWelderRevised/config/@OverrideFileName").InnerText.Trim();
                    if (temp.Length > 0)
                    {
                        OverrideFilename = temp;
                    }
                }
                // A blank value keeps the current setting. Text that bool.TryParse rejects, such
                // as "yes", sets it back to true.
                if (node.SelectSingleNode("//SturtzWelderRevised/config/@AppendBatchInformationToFileName") != null)
                {
                    string temp = node.SelectSingleNode("//SturtzWelderRevised/config/@AppendBatchInformationToFileName").InnerText.Trim();
                    if (temp.Length > 0)
                    {
                        bool good;
                        if (bool.TryParse(temp, out good))
                        {
                            this.AppendBatchInformationToFileName = good;
                        }
                        else
                        {
                            this.AppendBatchInformationToFileName = true;
                        }
                    }
                }

                XmlNodeList schedules = node.SelectNodes("//SturtzWelderRevised/Schedules/Schedule");
                foreach (XmlNode scheduleNode in schedules)
                {
                    // Schedule elements without a name attribute fill the shared All entry.
                    string scheduleName = "All";

                    if(scheduleNode.Attributes["name"] != null)
                    {
                        scheduleName = scheduleNode.Attributes["name"].Value;
                    }

                    // Only populate the schedule's sturtz numbers if we didn't already load it.
                    // The Weld numbers have caused problems here.  The configuration parser may
                    // call LoadXmlNode more than once (per process, not sure that it is cleared)
                    // causing some numbers to get overwritten with non-existent data.
                    if (!m_oConfig.ContainsKey(scheduleName))
                    {
                        // Attributes missing from the Schedule element are left out of this
                        // dictionary, so those keys fall back to All or Default at lookup time. A
                        // schedule named Default in the XML is never loaded, because that key
                        // already exists.
                        Dictionary<string, string> config = new Dictionary<string, string>();

                        for (int i = 0; i < CONFIG_NAMES.GetLength(0); i++)
                        {
                            if (!config.ContainsKey(CONFIG_NAMES[i,0]))
                            {
                                XmlNode configItem = scheduleNode.SelectSingleNode(CONFIG_NAMES[i,1]);
                                if (configItem != null)
                                {
                                    // For an attribute node, Value is the attribute text, which
                                    // may be empty.
                                    config.Add(CONFIG_NAMES[i, 0], configItem.Value);
                                }
                            }
                        }
                        m_oConfig.Add(scheduleName, config);
                    }
                }

                // A blank value keeps the current setting. Text that bool.TryParse rejects sets it
                // to false.
                if (node.SelectSingleNode("//SturtzWelderRevised/config/@SortByLineNumber") != null)
                {
                    string temp = node.SelectSingleNode("//SturtzWelderRevised/config/@SortByLineNumber").InnerText.Trim();
                    if (temp.Length > 0)
                    {
                        bool good;
                        if (bool.TryParse(temp, out good))
                        {
                            this.SortByLineNumber = good;
                        }
                        else
                        {
                            this.SortByLineNumber = false;
                        }
                    }
                }
            }
            #endregion
        }

        #endregion
    }

    #endregion
}
