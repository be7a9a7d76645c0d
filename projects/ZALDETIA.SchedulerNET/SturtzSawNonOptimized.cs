/*
 * Builds a fixed-width cutting-list text file for a saw from the scheduling database.
 * CreateOutputFile first asks the data access component for the assembly instance IDs of a batch
 * and machine. GetPartsForAssembly then loads one row per part, GetPartInfo turns each row into a
 * tagged record, and GetFileNameInfo supplies the schedule and batch names that
 * AppendAdditionalInformationToFilename adds to the output name before the file is written and
 * copied. DataAccess must be set before CreateOutputFile, because both queries read its connection
 * string. ConfigXML should be set first too, since its flags and instruction names shape the SQL
 * and the formatting.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Implements the machine integration contract; only the overload taking
    /// CreateOutputFileParameters produces a file.
    /// </summary>
    class SturtzSawNonOptimized : ICreateMachineIntegrationFile
    {
        #region Members

        #region Constants

        /// <summary>
        /// These aliases name the result columns in the SQL built by GetPartsForAssembly and are
        /// also the keys GetPartInfo reads, so a rename here changes both sides at once.
        /// </summary>
        private const String ORDER_NUMBER_TEXT = "OrderNumber";
        private const String PROFILE_TEXT = "Profile";
        private const String BIN_TEXT = "Bin";
        private const String COMMENT_TEXT = "Comment";
        private const String QUANTITY_TEXT = "Quantity";
        private const String COLOR_TEXT = "Color";
        private const String LENGTHPROFILE_TEXT = "CutLength";
        private const String ASSM_SEQ_TEXT = "AssemblySequenceID";
        private const String WO_ID_TEXT = "WorkOrderID";
        private const String WO_NUMBER_TEXT = "WorkOrderNumber";
        private const String CART_TEXT = "Cart";

        // TAGS
        private const String ORDER_NUMBER_FLAG = "K";
        /// <summary>
        /// Together with the K tag above, these one-letter tags prefix the record fields in the
        /// order K, P, T, N, A, C, L, and F0 closes every record.
        /// </summary>
        private const String PROFILE_ID_FLAG = "P";
        private const String COLOR_CODE_FLAG = "T";
        private const String BIN_NUMBER_FLAG = "N";
        private const String QUANTITY_FLAG = "A";
        private const String COMMENTS_FLAG = "C";
        private const String LENGTH_PROFILE_FLAG = "L";
        private const String DONE_FLAG = "F0";

        // FIELD SIZES
        private const char PAD_CHAR = ' ';
        /// <summary>
        /// PadTrimField forces every field to exactly these widths, so each record is 48
        /// characters: 39 of field data, seven tag letters and the two-character closing tag.
        /// </summary>
        private const int ORDER_NUMBER_SIZE = 10;
        private const int PROFILE_ID_SIZE = 5;
        private const int COLOR_CODE_SIZE = 2;
        private const int BIN_NUMBER_SIZE = 4;
        private const int QUANTITY_SIZE = 3;
        private const int COMMENTS_SIZE = 10;
        private const int LENGTH_PROFILE_SIZE = 5;

        // DEFAULTS
        private const String COMMENT_DEF_VALUE = "";
        /// <summary>
        /// Bin/cart value written when bin numbers are disabled or either column is null.
        /// </summary>
        private const String BIN_DEF_VALUE = "0000";

        // VINYL
        private const String VINYL_CHECK = "VL";
        /// <summary>
        /// Without a machine parts list, only part codes starting with VL are selected, minus these
        /// three exact codes.
        /// </summary>
        private const String VLCB_PART = "VL-CB";
        private const String VLHS_PART = "VL-H/S";
        private const String VLSSTOP_PART = "VL-SSTOP";

        #endregion

        protected BaseDataAccess m_oDA;
        private String m_DefaultFileName1 = "STURTZ.SAW";
        private String m_DefaultFileName2 = string.Empty;
        private String m_OutputFilePath1 = string.Empty;
        private string m_OutputFilePath2 = string.Empty;

        /// <summary>
        /// Kept so the setter can run its XPath queries; the flags below hold the parsed values.
        /// </summary>
        private XmlNode m_ConfigXMLNode;
        /// <summary>
        /// When true and no view rows are supplied, no IDs are requested and the parts query is
        /// limited to ID 0.
        /// </summary>
        private bool m_bUseView;
        private bool m_bConvertToImperial;
        private bool m_bConvertToMetric;
        private bool m_bDisplayReport;
        private bool m_bUsePartsList;
        private bool m_bUseWorkOrderForCustomerNumber;
        private bool m_bUseBinNumber;
        private bool m_bUseParentBinCart;
        private bool m_bSortByLineNumber;
        /// <summary>
        /// Matched with "=" in the color join, so the instruction name must match exactly.
        /// </summary>
        private string m_sColorPartInstruction = "Color";
        /// <summary>
        /// Matched with LIKE, so the default matches any instruction name ending in CutLength.
        /// </summary>
        private string m_sCutLengthPartInstruction = "%CutLength";
        /// <summary>
        /// An empty comment, profile or quantity instruction makes the query fall back to the line
        /// number, Parts.Code or AssmValue times PartValue respectively.
        /// </summary>
        private string m_sCommentPartInstruction = string.Empty;
        private string m_sProfilePartInstruction = string.Empty;
        private string m_sQuantityPartInstruction = string.Empty;
        /// <summary>
        /// None makes ViewData entries match WorkOrderID; any other view type matches the assembly
        /// instance ID.
        /// </summary>
        private ZALDETIA.View.ViewTypes m_oCurrentViewType = ZALDETIA.View.ViewTypes.None;

        #endregion

        #region Properties

        /// <summary>
        /// Set the data access component.
        /// </summary>
        public BaseDataAccess DataAccess
        {
            set { m_oDA = value; }
        }

        public String OutputFilePath1
        {
            get { return m_OutputFilePath1; }
            set { m_OutputFilePath1 = value; }
        }

        public string OutputFilePath2
        {
            set { m_OutputFilePath2 = value; }
        }

        public String DefaultFileName1
        {
            get { return m_DefaultFileName1; }
        }

        public String DefaultFileName2
        {
            get { return m_DefaultFileName2; }
        }

        public bool UseView
        {
            set { m_bUseView = value; }
        }

        public ZALDETIA.View.ViewTypes CurrentViewType
        {
            set { m_oCurrentViewType = value; }
        }

        public XmlNode ConfigXML
        {

            // Each attribute is read only when the config element carries it, so absent attributes
            // keep their current or default values. The "//" paths search the whole document that
            // owns the node, not just the node's subtree.
            set
            {
                m_ConfigXMLNode = value;
                if (value != null)
                {
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@DisplayReport]") != null)
                    {
                        // Case-insensitive comparison: anything other than "true" sets the flag to
                        // false.
                        m_bDisplayReport = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@DisplayReport").InnerText.ToLower() == "true";
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@ConvertToImperial]") != null)
                    {
                        m_bConvertToImperial = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@ConvertToImperial").InnerText.ToLower() == "true";
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@ConvertToMetric]") != null)
                    {
                        m_bConvertToMetric = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@ConvertToMetric").InnerText.ToLower() == "true";
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@UsePartsList]") != null)
                    {
                        m_bUsePartsList = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@UsePartsList").InnerText.ToLower() == "true";
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@ColorPartInstruction]") != null)
                    {
                        m_sColorPartInstruction = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@ColorPartInstruction").InnerText;
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@CutLengthPartInstruction]") != null)
                    {
                        m_sCutLengthPartInstruction = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@CutLengthPartInstruction").InnerText;
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@CommentPartInstruction]") != null)
                    {
                        m_sCommentPartInstruction = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@CommentPartInstruction").InnerText;
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@ProfilePartInstruction]") != null)
                    {
                        m_sProfilePartInstruction = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@ProfilePartInstruction").InnerText;
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@QuantityPartInstruction]") != null)
                    {
                        m_sQuantityPartInstruction = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@QuantityPartInstruction").InnerText;
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@UseWorkOrderForCustomerOrderNumber]") != null)
                    {
                        // bool.TryParse sets the flag to false when the text is not a recognised
                        // boolean.
                        bool.TryParse(m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@UseWorkOrderForCustomerOrderNumber").InnerText, out m_bUseWorkOrderForCustomerNumber);
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@UseBinNumber]") != null)
                    {
                        bool.TryParse(m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@UseBinNumber").InnerText, out m_bUseBinNumber);
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@UseParentBinCart]") != null)
                    {
                        bool.TryParse(m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@UseParentBinCart").InnerText, out m_bUseParentBinCart);
                    }
                    if (m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@SortByLineNumber]") != null)
                    {
                        bool.TryParse(m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@SortByLineNumber").InnerText, out m_bSortByLineNumber);
                    }
                    // Checked after all assignments, so the fields are already updated when this
                    // throws.
                    if (m_bConvertToImperial && m_bConvertToMetric)
                    {
                        throw new Exception("Both ConvertToImperial and ConvertToMetric set to true");
                    }
                }
            }
        }

        #endregion

        public bool CreateOutputFile(int WorkOrderID, String AssemblySequenceIDs)
        {
            throw new NotImplementedException("CreateOutputFile(int WorkOrderID, String AssemblySequenceIDs) is not implemented by this integration.");
        }

        /// <summary>
        /// Returns false only when both output paths are empty. Otherwise it returns true, even
        /// when no part rows were found and no file was written.
        /// </summary>
        public bool CreateOutputFile(CreateOutputFileParameters parameters)
        {
            int BatchID = parameters.BatchID;
            int MachineID = parameters.MachineID;
            System.Collections.Generic.List<String> ViewData = parameters.ViewData;
            String outputFile = m_OutputFilePath1;
            String outputFile2 = m_OutputFilePath2;

            String checkNumber = String.Empty,
               AssemblySequenceIDs = String.Empty,
               workOrderAsmIDs = String.Empty,
               assmEntryAsmIDs = String.Empty,
               outputInfo = String.Empty,
               partInfo = String.Empty,
               batchNumber,
               scheduleName;

            // If only the second path is configured, it becomes the primary one, which also stops
            // the copy step from running.
            if (outputFile.Trim() == String.Empty && outputFile2.Trim() != String.Empty)
            {
                outputFile = outputFile2;
                outputFile2 = string.Empty;
            }

            if (outputFile.Length == 0 && outputFile2.Length == 0)
                return false;

            StringBuilder sbData = new StringBuilder();

            // Get the list of data to be written to the file.
            List<int> workOrders = new List<int>();
            // With a view active but nothing selected, the list stays empty and the query below is
            // limited to ID 0.
            if (ViewData.Count > 0 || !m_bUseView)
                workOrders = m_oDA.GetAssemblySeqIDsForMachineAndBatch(BatchID, MachineID, ViewData, m_oCurrentViewType);

            // IDs 5 and 7 become "'5','7',"; the trailing comma is dropped below, giving "'5','7'"
            // for the SQL IN list.
            for (int i = 0; i < workOrders.Count; i++)
                AssemblySequenceIDs += "'" + workOrders[i] + "',";

            if (AssemblySequenceIDs.Length > 0)
                AssemblySequenceIDs = AssemblySequenceIDs.Trim().Substring(0, AssemblySequenceIDs.Length - 1);
            else
                AssemblySequenceIDs = "0";

            DataTable parts = GetPartsForAssembly(AssemblySequenceIDs, MachineID);

            // Column that ViewData values are compared against in the Select below.
            if (m_oCurrentViewType == ZALDETIA.View.ViewTypes.None)
                checkNumber = WO_ID_TEXT;
            else
                checkNumber = ASSM_SEQ_TEXT;

            // Line-number sorting keeps the order the query returned and ignores the order of
            // ViewData.
            if (m_bSortByLineNumber)
            {
                foreach (DataRow dr in parts.Rows)
                {
                    partInfo = GetPartInfo(dr);
                    if (partInfo != String.Empty)
                        sbData.Append(partInfo + "\r\n");
                }
            }
            else if (ViewData.Count > 0)
            {
                // Records are emitted in ViewData order and in query order within each entry. A
                // value listed twice writes its rows twice.
                foreach (string asmSeqID in ViewData)
                {
                    // DataTable.Select converts the quoted text to the column's type, e.g.
                    // "WorkOrderID= '12'".
                    DataRow[] drs = parts.Select(checkNumber + "= '" + asmSeqID.ToString() + "'");
                    if (drs.Length != 0)
                    {
                        for (int row = 0; row < drs.Length; row++)
                        {
                            DataRow dr = drs[row];
                            partInfo = GetPartInfo(dr);
                            if (partInfo != String.Empty)
                                sbData.Append(partInfo + "\r\n");
                        }
                    }
                }
            }
            else
            {
                // No sorting flag and no view rows: every row is written in query order.
                for (int row = 0; row < parts.Rows.Count; row++)
                {
                    DataRow dr = parts.Rows[row];
                    partInfo = GetPartInfo(dr);
                    if (partInfo != String.Empty)
                        sbData.Append(partInfo + "\r\n");
                }
            }

            // Runs even when no records were built, because the name is computed unconditionally.
            GetFileNameInfo(BatchID, out batchNumber, out scheduleName);

            // For example, "C:\out\CUT.SAW" with schedule "Week 3" and batch "B-12" becomes
            // "C:\out\CUT_Week3_B-12.SAW"; with no schedule or batch found it becomes "CUT__.SAW".
            outputFile = AppendAdditionalInformationToFilename(outputFile, scheduleName, batchNumber);

            // No file is created when there are no records.
            if (sbData.Length > 0)
            {
                outputInfo = sbData.ToString();
                CreateFile(outputFile, outputInfo);

                // The copy goes to the second path exactly as configured, without the schedule and
                // batch suffix, and overwrites any existing file there.
                if (File.Exists(outputFile) && outputFile2.Length > 0 && outputFile != outputFile2)
                {
                    File.Copy(outputFile, outputFile2, true);
                }
            }

            return true;
        }

        /// <summary>
        /// For each assembly instance in the batch, the RIGHT OUTER JOIN keeps that instance's own
        /// batch and schedule names and adds the batch name of its parent assembly's scheduled
        /// instance when one exists. The loop leaves the last non-empty parent batch name, or else
        /// the child batch name found before any parent name. The schedule name comes from the last
        /// row. With no rows, both outputs stay empty.
        /// </summary>
        private void GetFileNameInfo(int batchID, out string sBatchNumber, out string sScheduleName)
        {
            sBatchNumber = string.Empty;
            sScheduleName = string.Empty;

            StringBuilder sbSQL = new StringBuilder();
            sbSQL.AppendLine("SELECT BA.Name        as ParentBatchNumber,  ");
            sbSQL.AppendLine("       AD.BatchName   as ChildBatchNumber ,  ");
            sbSQL.AppendLine("       AD.Name        as Schedule  ");
            sbSQL.AppendLine("FROM Assemblies CA WITH (NOLOCK) ");
            sbSQL.AppendLine("  INNER JOIN AssemblyInstances AI WITH(NOLOCK)                      ON CA.ParentAssemblyID = AI.AssemblyID ");
            sbSQL.AppendLine("  INNER JOIN AssembliesToMasterSchedules AM WITH(NOLOCK)            ON AM.AssemblyInstanceID = AI.AssemblyInstanceID ");
            sbSQL.AppendLine("  INNER JOIN Batches BA WITH(NOLOCK)                                ON BA.BatchID = AM.BatchID ");
            sbSQL.AppendLine("  RIGHT OUTER JOIN (  ");
            sbSQL.AppendLine("     SELECT  AssemblyId, BA1.Name as BatchName,MA1.Name ");
            sbSQL.AppendLine("      FROM     AssemblyInstances AI1  WITH (NOLOCK) ");
            sbSQL.AppendLine("      INNER JOIN AssembliesToMasterSchedules AM1 WITH (NOLOCK)  ON AI1.AssemblyInstanceID = AM1.AssemblyInstanceID ");
            sbSQL.AppendLine("      INNER JOIN Batches BA1 WITH (NOLOCK)                      ON AM1.BatchID = BA1.BatchID ");
            sbSQL.AppendLine("      INNER JOIN MasterSchedules MA1 WITH (NOLOCK)              ON MA1.MasterScheduleID = AM1.MasterScheduleID ");
            sbSQL.AppendLine("      WHERE    BA1.BatchID = @BatchID ) AD ");
            sbSQL.AppendLine("  ON CA.AssemblyID = AD.AssemblyID");

            using (SqlConnection conn = new SqlConnection(m_oDA.SchedulerConfiguration.FENMEROConnectionString))
            {
                using (SqlCommand cmd = new SqlCommand(sbSQL.ToString(), conn))
                {
                    cmd.Parameters.AddWithValue("@BatchID", batchID);

                    cmd.Connection.Open();
                    SqlDataReader sdr = cmd.ExecuteReader();

                    while (sdr.Read())
                    {
                        // A null column reads as DBNull, whose ToString is empty, so the emptiness
                        // test is what skips missing parent names.
                        if (sdr["ParentBatchNumber"] != null && !string.IsNullOrEmpty(sdr["ParentBatchNumber"].ToString()))
                        {
                            sBatchNumber = sdr["ParentBatchNumber"].ToString();
                        }
                        if (string.IsNullOrEmpty(sBatchNumber) && sdr["ChildBatchNumber"] != null && !string.IsNullOrEmpty(sdr["ChildBatchNumber"].ToString()))
                        {
                            sBatchNumber = sdr["ChildBatchNumber"].ToString();
                        }

                        sScheduleName = sdr["Schedule"].ToString();
                    }

                    cmd.Connection.Close();
                }
            }
        }

        /// <summary>
        /// Builds one record from a part row. Null columns become empty text that the padding
        /// fills. For example, order "Q1234", profile "AB12", color "wh", bin 3, cart 1, quantity
        /// 4, comment "7" and length "36.5" give "KQ1234     PAB12 TWHN0301A004C7
        /// L03650F0".
        /// </summary>
        private string GetPartInfo(DataRow dr)
        {
            StringBuilder sbData = new StringBuilder();

            string sOrderNumber = string.Empty,
                   sProfile = string.Empty,
                   sColor = string.Empty,
                   sBinCart = string.Empty,
                   sQty = string.Empty,
                   sCom = string.Empty,
                   data = string.Empty;
            string sLengthProfile = string.Empty;

            // Profile is the part code or a part instruction
            if (dr[PROFILE_TEXT] != DBNull.Value)
                sProfile = dr[PROFILE_TEXT].ToString();

            // OrderNumber is the quote number or the work order number
            if (dr[ORDER_NUMBER_TEXT] != DBNull.Value)
            {
                // For work order numbers, trimRight false keeps the last ten characters of a
                // longer value, e.g. "WO0000012345" becomes "0000012345". Quote numbers keep their
                // first ten.
                if (m_bUseWorkOrderForCustomerNumber)
                {
                    sOrderNumber = PadTrimField(dr[ORDER_NUMBER_TEXT].ToString(), ORDER_NUMBER_SIZE, PAD_CHAR, true, false);
                }
                else
                {
                    sOrderNumber = PadTrimField(dr[ORDER_NUMBER_TEXT].ToString(), ORDER_NUMBER_SIZE, PAD_CHAR, true);
                }
            }


            // Color is the value of the configured color part instruction
            if (dr[COLOR_TEXT] != DBNull.Value)
                sColor = dr[COLOR_TEXT].ToString().ToUpper();

            if (dr[QUANTITY_TEXT] != DBNull.Value)
                sQty = dr[QUANTITY_TEXT].ToString();

            // Length is the value of the configured cut length part instruction
            if (dr[LENGTHPROFILE_TEXT] != DBNull.Value)
                sLengthProfile = dr[LENGTHPROFILE_TEXT].ToString();

            // Comment 
            if (dr[COMMENT_TEXT] != DBNull.Value)
                sCom = dr[COMMENT_TEXT].ToString();

            // Bin and cart are each left-padded with zeros to two characters and concatenated,
            // e.g. bin 3 and cart 12 give "0312". A longer value keeps its first two characters.
            if (m_bUseBinNumber && dr[BIN_TEXT] != DBNull.Value && dr[CART_TEXT] != DBNull.Value)
                sBinCart = PadTrimField(dr[BIN_TEXT].ToString(), 2, '0', false) + PadTrimField(dr[CART_TEXT].ToString(), 2, '0', false);
            else
                sBinCart = BIN_DEF_VALUE;

            sProfile = PadTrimField(sProfile, PROFILE_ID_SIZE, PAD_CHAR, true);
            sColor = PadTrimField(sColor, COLOR_CODE_SIZE, PAD_CHAR, true);
            // Both branches above already produce four characters, so this only enforces the
            // width.
            sBinCart = PadTrimField(sBinCart, BIN_NUMBER_SIZE, '0', false);
            // Quantities wider than three characters are cut to their leading three.
            sQty = PadTrimField(sQty, QUANTITY_SIZE, '0', false);
            sCom = PadTrimField(sCom, COMMENTS_SIZE, PAD_CHAR, true);
            // FormatLength gives the length in hundredths without a decimal point, which is then
            // zero-padded to five digits.
            sLengthProfile = FormatLength(sLengthProfile);
            sLengthProfile = PadTrimField(sLengthProfile, LENGTH_PROFILE_SIZE, '0', false);

            sbData.Append(ORDER_NUMBER_FLAG + sOrderNumber);
            sbData.Append(PROFILE_ID_FLAG + sProfile);
            sbData.Append(COLOR_CODE_FLAG + sColor);
            sbData.Append(BIN_NUMBER_FLAG + sBinCart);
            sbData.Append(QUANTITY_FLAG + sQty);
            sbData.Append(COMMENTS_FLAG + sCom);
            sbData.Append(LENGTH_PROFILE_FLAG + sLengthProfile);
            sbData.Append(DONE_FLAG);

            return sbData.ToString();
        }

        /// <summary>
        /// Default overload: values that are too long keep their leading characters.
        /// </summary>
        private string PadTrimField(string Data, int MaxDataLength, char PadChar, bool PadRight)
        {
            return PadTrimField(Data, MaxDataLength, PadChar, PadRight, true);
        }

        /// <summary>
        /// Always returns exactly MaxDataLength characters: longer input is cut from the right end,
        /// or from the left when trimRight is false, and shorter input is padded on the chosen
        /// side. Empty input gives a run of pad characters.
        /// </summary>
        private string PadTrimField(string Data, int MaxDataLength, char PadChar, bool PadRight, bool trimRight)
        {
            string returnValue = string.Empty;

            if (Data.Length > MaxDataLength)
            {
                if (trimRight)
                {
                    returnValue = Data.Substring(0, MaxDataLength);
                }
                else
                {
                    returnValue = Data.Substring(Data.Length - MaxDataLength, MaxDataLength);
                }
            }
            else if (PadRight)
                returnValue = Data.PadRight(MaxDataLength, PadChar);
            else
                returnValue = Data.PadLeft(MaxDataLength, PadChar);

            return returnValue;
        }

        /// <summary>
        /// FileInfo.CreateText creates or overwrites the file and writes UTF-8 text.
        /// </summary>
        private void CreateFile(string fileName, string output)
        {
            FileInfo newFile = new FileInfo(fileName);
            StreamWriter sw = newFile.CreateText();
            sw.Write(output);
            sw.Close();
        }

        /// <summary>
        /// Builds and runs the parts query. Column sources depend on the configured instructions
        /// and flags. The ID list is placed directly in the IN clause, while instruction names are
        /// passed as parameters. Because of the LEFT OUTER JOINs, a part without matching
        /// instructions still returns a row with nulls, and a part with several matching
        /// instructions returns one row per match.
        /// </summary>
        private DataTable GetPartsForAssembly(String AssemblySequenceID, int MachineID)
        {
            DataTable returnValue = new DataTable();
            // Get a list of the parts and the necessary information about each.
            using (SqlConnection conn = new SqlConnection(m_oDA.SchedulerConfiguration.FENMEROConnectionString))
            {
                StringBuilder sbSQL = new StringBuilder();
                sbSQL.Append("SELECT ");
                if (m_bUseWorkOrderForCustomerNumber)
                {
                    // Chooses the OrderNumber source, which GetPartInfo then trims from the
                    // matching end.
                    sbSQL.AppendFormat("WorkOrders.WorkOrderNumber AS {0}, ", ORDER_NUMBER_TEXT);
                }
                else
                {
                    sbSQL.AppendFormat("Q.QuoteNumber AS {0}, ", ORDER_NUMBER_TEXT);
                }
                if (string.IsNullOrEmpty(m_sQuantityPartInstruction))
                {
                    sbSQL.AppendFormat("(Assemblies.AssmValue * Parts.PartValue) AS {0}, ", QUANTITY_TEXT);
                }
                else
                {
                    sbSQL.AppendFormat("PIQuantity.InstructionValue AS {0}, ", QUANTITY_TEXT);
                }

                sbSQL.AppendFormat("AssemblyInstances.AssemblyInstanceID AS {0}, ", ASSM_SEQ_TEXT);
                sbSQL.AppendFormat("AssemblyInstances.WorkOrderID AS {0}, ", WO_ID_TEXT);

                if (string.IsNullOrEmpty(m_sProfilePartInstruction))
                {
                    sbSQL.AppendFormat("Parts.Code AS {0}, ", PROFILE_TEXT);
                }
                else
                {
                    sbSQL.AppendFormat("PIProfile.InstructionValue AS {0}, ", PROFILE_TEXT);
                }
                if (m_sCommentPartInstruction != string.Empty)
                {
                    sbSQL.AppendFormat("PIComment.InstructionValue AS {0}, ", COMMENT_TEXT);
                }
                else
                {
                    // Without a comment instruction, the line item number fills the comment field.
                    sbSQL.AppendFormat("LIM.LineNumber AS {0}, ", COMMENT_TEXT);
                }
                sbSQL.AppendFormat("PIColor.InstructionValue AS {0}, ", COLOR_TEXT);
                sbSQL.AppendFormat("PICutLength.InstructionValue AS {0}, ", LENGTHPROFILE_TEXT);
                if (m_bUseParentBinCart)
                {
                    // Takes the bin of the parent assembly's instance in the same work order,
                    // choosing the highest numeric bin, and falls back to this instance's own bin.
                    sbSQL.AppendFormat("ISNULL((SELECT TOP 1 ASMI.Bin  FROM  dbo.AssemblyInstances ASMI WITH (NOLOCK) INNER JOIN Assemblies ASM WITH (NOLOCK) ON ASM.AssemblyID = ASMI.AssemblyID WHERE ASM.AssemblyID = Assemblies.ParentAssemblyID AND ASMI.WorkOrderID = WorkOrders.WorkOrderID ORDER BY CAST(ASMI.Bin  AS INT) DESC), AssemblyInstances.Bin)  AS {0}, ", BIN_TEXT);
                    // Same lookup for the cart. This is the last select column, so it has no
                    // trailing comma before FROM.
                    sbSQL.AppendFormat("ISNULL((SELECT TOP 1 ASMI.Cart FROM  dbo.AssemblyInstances ASMI WITH (NOLOCK) INNER JOIN Assemblies ASM WITH (NOLOCK) ON ASM.AssemblyID = ASMI.AssemblyID WHERE ASM.AssemblyID = Assemblies.ParentAssemblyID AND ASMI.WorkOrderID = WorkOrders.WorkOrderID ORDER BY CAST(ASMI.Cart AS INT) DESC), AssemblyInstances.Cart) AS {0} ", CART_TEXT);
                }
                else
                {
                    sbSQL.AppendFormat("AssemblyInstances.Bin AS {0}, ", BIN_TEXT);
                    sbSQL.AppendFormat("AssemblyInstances.Cart AS {0} ", CART_TEXT);
                }

                sbSQL.AppendLine("FROM AssemblyInstances WITH (NOLOCK) ");
                sbSQL.AppendLine(" INNER JOIN Assemblies WITH (NOLOCK) ON Assemblies.AssemblyID = AssemblyInstances.AssemblyID ");
                sbSQL.AppendLine(" INNER JOIN PartSequences WITH (NOLOCK) ON PartSequences.AssemblyInstanceID = AssemblyInstances.AssemblyInstanceID ");
                sbSQL.AppendLine(" INNER JOIN Parts WITH (NOLOCK) ON Parts.PartID = PartSequences.PartID ");
                sbSQL.AppendLine(" INNER JOIN dbo.LineItems LI WITH (NOLOCK) ON LI.LineItemID = Assemblies.LineItemID ");
                sbSQL.AppendLine(" INNER JOIN dbo.LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID ");
                sbSQL.AppendLine(" INNER JOIN WorkOrders WITH (NOLOCK) ON AssemblyInstances.WorkOrderID = WorkOrders.WorkOrderID ");
                sbSQL.AppendLine(" INNER JOIN dbo.Quotes Q WITH (NOLOCK) ON Q.QuoteID = LIM.QuoteID ");
                sbSQL.AppendLine(" LEFT OUTER JOIN PartInstructions PIColor WITH (NOLOCK) ON (PIColor.PartID = Parts.PartID AND PIColor.Name = @ColorPartInstruction) ");
                sbSQL.AppendLine(" LEFT OUTER JOIN PartInstructions PICutLength WITH (NOLOCK) ON (PICutLength.PartID = Parts.PartID AND PICutLength.Name LIKE @CutLengthPartInstruction) ");
                if (!string.IsNullOrEmpty(m_sProfilePartInstruction))
                {
                    sbSQL.AppendLine(" LEFT OUTER JOIN PartInstructions PIProfile WITH (NOLOCK) ON (PIProfile.PartID = Parts.PartID AND PIProfile.Name LIKE @ProfilePartInstruction) ");
                }
                if (!string.IsNullOrEmpty(m_sQuantityPartInstruction))
                {
                    sbSQL.AppendLine(" LEFT OUTER JOIN PartInstructions PIQuantity WITH (NOLOCK) ON (PIQuantity.PartID = Parts.PartID AND PIQuantity.Name LIKE @QuantityPartInstruction) ");
                }
                if (m_sCommentPartInstruction != string.Empty)
                {
                    sbSQL.AppendLine(" LEFT OUTER JOIN PartInstructions PIComment WITH (NOLOCK) ON (PIComment.PartID = Parts.PartID AND PIComment.Name = @CommentPartInstruction) ");
                }
                // The ID list prepared by CreateOutputFile, or "0", is inserted as text.
                sbSQL.AppendFormat(" WHERE AssemblyInstances.AssemblyInstanceID IN ({0}) ", AssemblySequenceID.ToString());
                if (m_bUsePartsList)
                {
                    // A part passes if the machine lists its code (case-insensitive) or "*", or if
                    // the machine has no MachinesToParts entries at all.
                    sbSQL.AppendFormat(" AND (EXISTS (SELECT 1 FROM MachinesToParts WITH (NOLOCK) WHERE MachineID = {0} ", MachineID.ToString()).AppendLine();
                    sbSQL.AppendLine(" AND (LOWER(MachinesToParts.PartNumber) = LOWER(Parts.Code) OR MachinesToParts.PartNumber = '*'))");
                    sbSQL.AppendFormat(" OR NOT EXISTS (SELECT 1 FROM MachinesToParts WITH (NOLOCK) WHERE MachineID = {0})) ", MachineID.ToString());
                }
                else
                {
                    sbSQL.AppendFormat(" AND (Parts.Code Like '{0}%' AND Parts.Code NOT IN ('{1}', '{2}', '{3}')) ", VINYL_CHECK, VLCB_PART, VLHS_PART, VLSSTOP_PART);
                }
                sbSQL.AppendLine();
                // Both orderings group by order number first; the flag only decides whether line
                // number or part code comes next.
                if (m_bSortByLineNumber)
                {
                    sbSQL.AppendFormat(" ORDER BY {0}, LIM.LineNumber, Parts.Code", ORDER_NUMBER_TEXT);
                }
                else
                {
                    sbSQL.AppendFormat(" ORDER BY {0}, Parts.Code, LIM.LineNumber", ORDER_NUMBER_TEXT);
                }
                using (SqlCommand comm = new SqlCommand(sbSQL.ToString(), conn))
                {
                    // All five parameters are always supplied, whether or not the built query
                    // references them.
                    comm.Parameters.AddWithValue("@ColorPartInstruction", m_sColorPartInstruction ?? string.Empty);
                    comm.Parameters.AddWithValue("@CutLengthPartInstruction", m_sCutLengthPartInstruction ?? string.Empty);
                    comm.Parameters.AddWithValue("@ProfilePartInstruction", m_sProfilePartInstruction ?? string.Empty);
                    comm.Parameters.AddWithValue("@QuantityPartInstruction", m_sQuantityPartInstruction ?? string.Empty);
                    comm.Parameters.AddWithValue("@CommentPartInstruction", m_sCommentPartInstruction ?? string.Empty);

                    using (SqlDataAdapter da = new SqlDataAdapter(comm))
                    {
                        conn.Open();
                        // The timeout is set before Fill, which is the step that executes the
                        // command.
                        comm.CommandTimeout = m_oDA.SchedulerConfiguration.CommandTimeOut;
                        da.Fill(returnValue);
                    }
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Converts a length to hundredths with the point removed: "36" becomes "3600", "36."
        /// becomes "3600", "36.5" becomes "3650", "36.25" becomes "3625", and "36.127" is rounded
        /// to 36.13, giving "3613". Empty input becomes "00".
        /// </summary>
        private string FormatLength(string Length)
        {
            string lengthStripped = StripNonNumeric(Length), newLength;

            int pos = lengthStripped.IndexOf('.');
            if (pos > -1)
            {
                // Counts the digits after the point to decide how many zeros to add, or whether to
                // round.
                switch (lengthStripped.Length - 1 - pos)
                {
                    case 0:
                        lengthStripped = lengthStripped + "00";
                        break;
                    case 1:
                        lengthStripped = lengthStripped + "0";
                        break;
                    case 2:
                        break;
                    default:
                        double dLength;
                        // Invariant culture makes "." the decimal separator, whatever the
                        // machine's regional settings.
                        dLength = Math.Round(Convert.ToDouble(lengthStripped, CultureInfo.InvariantCulture), 2);
                        lengthStripped = String.Format(CultureInfo.InvariantCulture, "{0:0.00}", dLength);
                        break;
                }
                lengthStripped = lengthStripped.Replace(".", string.Empty);
            }
            else
                lengthStripped = lengthStripped + "00";

            newLength = lengthStripped;
            return newLength;
        }

        /// <summary>
        /// Keeps only digits and dots, so "12.5 in" becomes "12.5". Null or empty input returns
        /// empty.
        /// </summary>
        public string StripNonNumeric(string alphaNumericText)
        {
            StringBuilder sb = new StringBuilder();
            if (alphaNumericText != string.Empty && alphaNumericText != null)
            {
                // For the stripping, assume that we're working with a 
                // variable-based string (passed in from the calling function)
                // so we have to create a copy of it locally to modify.
                string readWrite = alphaNumericText;

                for (int i = 0; i < readWrite.Length; i++)
                {
                    char c = readWrite[i];
                    if (char.IsDigit(c) || c == '.')
                        sb.Append(c);
                }

                return sb.ToString();
            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Inserts "_schedule_batch" between the file name and its extension. Only the name part
        /// passes through MakeSafeFilename, so the directory is kept as given.
        /// </summary>
        private string AppendAdditionalInformationToFilename(string fileName, string scheduleName, string batchNumber)
        {

            string filePath = Path.GetDirectoryName(fileName);
            string fileNameWithoutExtention = Path.GetFileNameWithoutExtension(fileName);
            string extension = Path.GetExtension(fileName);

            fileNameWithoutExtention = MakeSafeFilename(string.Format("{0}_{1}_{2}{3}", fileNameWithoutExtention, scheduleName, batchNumber ,extension));

            return Path.Combine(filePath, fileNameWithoutExtention);

        }

        /// <summary>
        /// Removes spaces first, then every character the platform forbids in file names. The dot
        /// before the extension is kept.
        /// </summary>
        private string MakeSafeFilename(string filename)
        {
            string returnValue = filename.Replace(" ", "");

            foreach (char inChar in Path.GetInvalidFileNameChars())
            {
                returnValue = returnValue.Replace(inChar.ToString(), "");
            }

            return returnValue;
        }
    }
}
