/*
 * Writes a fixed-width saw cut file for the parts of one batch on one machine. CreateOutputFile
 * fetches the parts through the data access object, gets optimized XML from
 * MachineIntegrationHelper and turns each bar and cut part into a 48-character line through
 * CreateMaterialCutListFile. A FixtureGroups root gives one file per group with a name suffix, and
 * any other root gives a single file. Each file is then optionally copied to a second path and
 * shown in a report. DataAccess, ConfigXML and the output path setters must be called before
 * CreateOutputFile, whose batch ID DisplayReport later reuses.
 */
#region Using Directives
using System;
using System.Xml;
using System.Globalization;
using System.IO;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
#endregion

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// GetConversion and GetChildValue are virtual so that subclasses can change how lengths are
    /// written without changing how the file is laid out.
    /// </summary>
    public class SturtzSawOptimized : ICreateMachineIntegrationFile
    {
        private bool m_bUseView;
        private ZALDETIA.View.ViewTypes m_oCurrentViewType;

        /// <summary>
        /// The getter returns the value given to the setter.
        /// </summary>
        public string OutputFilePath1
        {
            get { return m_OutputFilePath1; }
            set { m_OutputFilePath1 = value; }
        }

        /// <summary>
        /// When set, this second path gets a copy of each file written to the first path. It is
        /// write-only.
        /// </summary>
        public string OutputFilePath2
        {
            set { m_OutputFilePath2 = value; }
        }

        /// <summary>
        /// Exposed through DefaultFileName1. The second default name stays empty.
        /// </summary>
        private string m_DefaultFileName1 = "STURTZ.SAW";
        private string m_DefaultFileName2 = string.Empty;
        private string m_OutputFilePath1 = string.Empty;
        private string m_OutputFilePath2 = string.Empty;
        private string m_DefaultFilePath1 = string.Empty;

	    public string DefaultFileName1
	    {
		    get
		    {
			    return m_DefaultFileName1;
		    }
	    }
	    public string DefaultFileName2
	    {
		    get
		    {
			    return m_DefaultFileName2;
		    }
	    }

        public bool UseView
        {
            set { m_bUseView = value; }
        }

        public ZALDETIA.View.ViewTypes CurrentViewType
        {
            set { m_oCurrentViewType = value; }
        }

        /// <summary>
        /// With ConvertToImperial the value is divided by 25.4 and not rounded, so "25.4" gives
        /// "1". With ConvertToMetric it is multiplied by 25.4 and rounded to a whole number, so
        /// "1.5" gives 38.1, which becomes "38". With neither flag set, or when the text does not
        /// parse as an invariant-culture number, the input comes back unchanged.
        /// </summary>
        public virtual string GetConversion(string sValue)
        {
            string sConvertedValue = sValue;

            try
            {
                if ( m_bConvertToImperial )
                {
                    sConvertedValue = (Convert.ToDouble(sValue, CultureInfo.InvariantCulture) / 25.4).ToString(CultureInfo.InvariantCulture);
                }
                else if ( m_bConvertToMetric )
                {
                    sConvertedValue = Math.Round(Convert.ToDouble(sValue, CultureInfo.InvariantCulture) * 25.4).ToString(CultureInfo.InvariantCulture);
                }
            }
            catch
            {}
            return sConvertedValue;
        }

        private XmlNode m_ConfigXMLNode;
        /// <summary>
        /// The XPath queries start with "//", so they search the whole document that holds the
        /// node. An attribute that is absent leaves its flag at its previous value, and a null
        /// value only clears the stored node.
        /// </summary>
        public XmlNode ConfigXML
        {
            set
            {
                m_ConfigXMLNode = value;
                if ( value != null )
                {
                    if ( m_ConfigXMLNode.SelectSingleNode("//SturtzSawOptimized/config[@DisplayReport]") != null )
                    {
                        // The comparison ignores case, so "True" turns the option on, and any
                        // other text turns it off.
                        m_bDisplayReport = m_ConfigXMLNode.SelectSingleNode("//SturtzSawOptimized/config/@DisplayReport").InnerText.ToLower() == "true";
                    }
                    if ( m_ConfigXMLNode.SelectSingleNode("//SturtzSawOptimized/config[@ConvertToImperial]") != null )
                    {
                        m_bConvertToImperial = m_ConfigXMLNode.SelectSingleNode("//SturtzSawOptimized/config/@ConvertToImperial").InnerText.ToLower() == "true";
                    }
                    if ( m_ConfigXMLNode.SelectSingleNode("//SturtzSawOptimized/config[@ConvertToMetric]") != null )
                    {
                        m_bConvertToMetric = m_ConfigXMLNode.SelectSingleNode("//SturtzSawOptimized/config/@ConvertToMetric").InnerText.ToLower() == "true";
                    }
                    // Both flags have already been stored when this exception reaches the caller
                    // of the setter.
                    if ( m_bConvertToImperial && m_bConvertToMetric )
                    {
                        throw new Exception("Both ConvertToImperial and ConvertToMetric set to true");
                    }
                }
            }
        }

        /// <summary>
        /// Set by CreateOutputFile and read by PrepareXMLDocumentForReport to look up the batch
        /// name, so a report needs a prior CreateOutputFile call on the same instance.
        /// </summary>
        private int m_gBatchID;

        bool m_bDisplayReport;
        bool m_bConvertToImperial;
        bool m_bConvertToMetric;

        public SturtzSawOptimized()
        {}

	    /// <summary>
	    /// Builds a left-aligned text field: double quotes are removed, then the text is padded on
	    /// the right with spaces and cut to len. For example, s("NEWBAR", 10) gives "NEWBAR"
	    /// followed by four spaces. o must not be null.
	    /// </summary>
	    protected string s(object o, int len)
	    {
            string sVal = o.ToString();
            sVal = sVal.Replace("\"", string.Empty);
			sVal = sVal.PadRight(len,' ');
			if(sVal.Length>len)
			{
				sVal = sVal.Substring(0,len);
			}
			return sVal;
	    }

	    /// <summary>
	    /// Builds a right-aligned field: n("1", 3) gives two spaces then "1". Text that is too long
	    /// keeps its leftmost characters, so "123456" at width 5 becomes "12345".
	    /// </summary>
	    protected string n(object o, int len)
	    {
            string sVal = o.ToString();
            sVal = sVal.Replace("\"", string.Empty);
			sVal = sVal.PadLeft(len,' ');
			if(sVal.Length>len)
			{
				sVal = sVal.Substring(0,len);
			}
			return sVal;
	    }

	    /// <summary>
	    /// Used for the parts query and the batch name, so it must be set before CreateOutputFile
	    /// or DisplayReport runs.
	    /// </summary>
	    protected BaseDataAccess m_oDA;
	    public BaseDataAccess DataAccess
	    {
		    set
		    {
			    m_oDA = value;
		    }
	    }
        /// <summary>
        /// Returns the inner text of the first child whose name matches regardless of case, or
        /// Default when there is none. Only direct children are searched. A part's Length goes
        /// through GetConversion, like the bar's MaterialLength.
        /// </summary>
        public virtual string GetChildValue(XmlNode node, string ChildName, string Default)
        {
            foreach( XmlNode childNode in node.ChildNodes )
            {
                if ( childNode.Name.ToUpper() == ChildName.ToUpper() )
                {
                    // Only the exact name "Length" is converted. "MaterialLength" comes back raw,
                    // and CreateMaterialCutListFile converts it itself.
                    return ChildName.ToUpper() == "LENGTH" ? GetConversion(childNode.InnerText) : childNode.InnerText;
                }
            }
            
            return Default;
        }

        /// <summary>
        /// Matches names regardless of case and returns null when no direct child matches.
        /// </summary>
        private XmlNode GetChild(XmlNode node, string ChildName)
        {
            foreach( XmlNode childNode in node.ChildNodes )
            {
                if ( childNode.Name.ToUpper() == ChildName.ToUpper() )
                {
                    return childNode;
                }
            }

            return null;
        }

        /// <summary>
        /// String.Replace inserts the suffix before every occurrence of the extension text. For
        /// example, "out\cuts.SAW" with ".SAW" and "_A" gives "out\cuts_A.SAW". A path that does
        /// not contain the extension, which is case-sensitive here, comes back unchanged.
        /// </summary>
        internal static string AddSuffixBeforeExtension(string sPath, string sExtension, string sSuffix)
        {
            if (sExtension.Length == 0)
            {
                return sPath + sSuffix;
            }
            return sPath.Replace(sExtension, sSuffix + sExtension);
        }

        /// <summary>
        /// This overload always throws; only the overload that takes parameters writes files.
        /// </summary>
        public bool CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs)
        {
            throw new NotImplementedException("CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs) is not implemented by this integration.");
        }

        public bool CreateOutputFile(CreateOutputFileParameters parameters)
        {
            var batchID = parameters.BatchID;
            var machineID = parameters.MachineID;
            var viewData = parameters.ViewData;

            m_gBatchID = batchID;

            string sDefaultPath1 = m_OutputFilePath1;
            string sDefaultPath2 = m_OutputFilePath2;
            // When only the second path is set, it becomes the primary path, so the file is
            // written once and nothing is copied.
            if (sDefaultPath1.Trim() == string.Empty && sDefaultPath2.Trim() != string.Empty)
            {
                sDefaultPath1 = sDefaultPath2;
                sDefaultPath2 = string.Empty;
            }
            // Returns false before any data is queried when there is nowhere to write.
            if (sDefaultPath1.Length == 0 && sDefaultPath2.Length == 0)
                return false;

            var allPartsForMachineAndBatch = m_oDA.GetAllPartsForMachineAndBatch(batchID, machineID);
            string sXML = MachineIntegrationHelper.GetOptimizedXML(m_oDA, allPartsForMachineAndBatch, new SchedulerConfiguration());
            // An empty XML string means optimization failed, which shows the error message box
            // below.
            if (sXML.Length > 0)
            {

                XmlDocument reportDoc = new XmlDocument();
                reportDoc.LoadXml(sXML);
                // Check for " fixturegroup" elements
                if (reportDoc.DocumentElement.Name.ToUpper() == "FIXTUREGROUPS")
                {
                    // Counts the groups from 1 for every child, so a third group without a Name
                    // element gets the suffix "_3".
                    int i = 1;
                    // The extension of the primary path is also used to place the suffix in the
                    // secondary path.
                    FileInfo path = new FileInfo(sDefaultPath1);
                    foreach (XmlNode node in reportDoc.DocumentElement.ChildNodes)
                    {
                        var makeNode = node.SelectSingleNode("Name");

                        string sOutputPath1 = string.Empty;
                        string sOutputPath2 = string.Empty;
                        if (makeNode != null && makeNode.InnerText != string.Empty)
                        {
                            sOutputPath1 = AddSuffixBeforeExtension(sDefaultPath1, path.Extension, "_" + makeNode.InnerText);
                            if (sDefaultPath2.Length > 0)
                            {
                                sOutputPath2 = AddSuffixBeforeExtension(sDefaultPath2, path.Extension, "_" + makeNode.InnerText);
                            }
                        }
                        else
                        {
                            sOutputPath1 = AddSuffixBeforeExtension(sDefaultPath1, path.Extension, "_" + i);
                            if (sDefaultPath2.Length > 0)
                            {
                                sOutputPath2 = AddSuffixBeforeExtension(sDefaultPath2, path.Extension, "_" + i);
                            }
                        }
                        CreateMaterialCutListFile(sOutputPath1, node.SelectNodes("MaterialCutList"));
                        // The copy overwrites any existing file and is skipped when the two paths
                        // are equal.
                        if (File.Exists(sOutputPath1) && sOutputPath2.Length > 0 && sOutputPath1 != sOutputPath2)
                        {
                            File.Copy(sOutputPath1, sOutputPath2, true);
                        }
                        i += 1;
                    }
                }
                else
                {
                    // This matches only when the root is named exactly MaterialCutList. Otherwise
                    // the list is empty and the file holds just one line break.
                    var rootNodes = reportDoc.SelectNodes("/MaterialCutList");
                    CreateMaterialCutListFile(sDefaultPath1, rootNodes);
                    if (File.Exists(sDefaultPath1) && sDefaultPath2.Length > 0 && sDefaultPath1 != sDefaultPath2)
                    {
                        File.Copy(sDefaultPath1, sDefaultPath2, true);
                    }
                }
                // The report is built from the same document after all files have been written.
                if ( m_bDisplayReport )
                {
                    DisplayReport(reportDoc);
                }
                return true;
            }
            else
            {
                TormeVex.ZALDETIABox.Show("Optimization failed, machine file was not created.", "Error", MessageBoxButtons.OK);
                return false;
            }
        }




        /// <summary>
        /// Numbers every MaterialCut element in document order with an id attribute starting at 1.
        /// It then appends a ReportInfo element holding the batch name and writes the changed
        /// document to a new GUID-named XML file at the root of drive C, returning that file's
        /// path. The caller's document is modified in place.
        /// </summary>
        private string PrepareXMLDocumentForReport(XmlDocument xmlDoc)
        {
            XmlNodeList list = xmlDoc.SelectNodes("//MaterialCut");

            for (int i = 0; i < list.Count; i++)
            {
                XmlNode node = list[i];
                XmlAttribute attr = xmlDoc.CreateAttribute("id");
                attr.Value = (i + 1).ToString();
                node.Attributes.Append(attr);
            }

            XmlNode nodeUserInfo = xmlDoc.CreateNode(XmlNodeType.Element, "ReportInfo", null);
            XmlNode nodeBatchName = xmlDoc.CreateNode(XmlNodeType.Element, "BatchName", null);
            nodeBatchName.InnerText = m_oDA.GetBatchName(m_gBatchID);
            nodeUserInfo.AppendChild(nodeBatchName);

            xmlDoc.DocumentElement.AppendChild(nodeUserInfo);

            string xmlFileName = @"C:\" + Guid.NewGuid().ToString() + ".xml";
            FileInfo file = new FileInfo(xmlFileName);
            StreamWriter writer = file.CreateText();

            string xmlText = xmlDoc.OuterXml.Trim();

            writer.Write(xmlText);
            writer.Close();

            return xmlFileName;
        }

        /// <summary>
        /// Runs the report from the temporary XML file, opens the viewer without blocking, and then
        /// deletes the file.
        /// </summary>
        public void DisplayReport(XmlDocument xmlDoc) {
            string xmlFileName = PrepareXMLDocumentForReport(xmlDoc);
            var actReport = ZALDETIA.ActiveReports.ActiveReportStandardReports.GetSturtzSawOptimizedReport(xmlFileName);

            actReport.RunReport(false);

            frmReportViewer actReportViewer = new frmReportViewer(actReport);
            actReportViewer.Show();

            FileInfo fileInfo = new FileInfo(xmlFileName);
            fileInfo.Delete();
        }

        /// <summary>
        /// Each child of a MaterialCutList node is treated as a bar. It gets one header line,
        /// followed by one line for each cut part that is not scrap. Every line has seven lettered
        /// fields of widths 10, 5, 2, 4, 3, 10 and 5, followed by "F0", which makes 48 characters.
        /// CreateText overwrites any existing file.
        /// </summary>
        private void CreateMaterialCutListFile(string sFile, XmlNodeList nodeList)
        {
            string sAllLines = "";
            foreach ( XmlNode childNode in nodeList )
            {
                if ( childNode.Name.ToUpper() == "MATERIALCUTLIST" )
                {
                    foreach ( XmlNode fixtureGroupNode in childNode.ChildNodes )
                    {
                        // The line break goes before every line except the first, so records are
                        // never separated by blank lines.
                        if ( sAllLines.Length > 0 ) 
                        {
                            sAllLines += "\r\n";
                        }
                        string sMatLen = GetChildValue(fixtureGroupNode, "MaterialLength", "0");
                        // MaterialLength is converted here because GetChildValue converts only
                        // "Length". A missing value starts as "0".
                        sMatLen = GetConversion(sMatLen);
                        // The bar header line uses the fixed text NEWBAR, a quantity of 1, an
                        // empty bin and an empty comment.
                        sAllLines += "K" + s("NEWBAR", 10)	                                              +
                            "P" + s(GetChildValue(fixtureGroupNode, "Profile", ""), 5)      		   +
                            "T" + s(GetChildValue(fixtureGroupNode, "Color", ""), 2)                   +
                            "N" + n("", 4)                                                              +
                            "A" + n("1", 3)                                                             +
                            "C" + s("", 10)                                                             +
                            "L" + n(sMatLen, 5)                                                        +
                            "F0";
                        // Each bar node must contain a CutParts child, because GetChild returns
                        // null when it is absent.
                        foreach( XmlNode materialCutListNode in GetChild(fixtureGroupNode, "CutParts") )
                        {
                            // IsScrap must hold text that Convert.ToBoolean accepts, such as
                            // "true" or "False". An absent element yields the empty default, which
                            // it rejects with a FormatException.
                            if (! System.Convert.ToBoolean(GetChildValue(materialCutListNode, "IsScrap", "")) )
                            {
                                if ( sAllLines.Length > 0 ) 
                                {
                                    sAllLines += "\r\n";
                                }
                                // Length is converted inside GetChildValue. For example, "60" with
                                // ConvertToMetric becomes "1524", and n pads it to a width of 5
                                // with one leading space.
                                sAllLines += "K" + s(GetChildValue(materialCutListNode, "OrderNumber", ""), 10)	                + 
                                    "P" + s(GetChildValue(materialCutListNode, "ProfileID", ""), 5)      				+
                                    "T" + s(GetChildValue(materialCutListNode, "Color", ""), 2)                   		+
                                    "N" + n(GetChildValue(materialCutListNode, "BinLocation", ""), 4)                   +
                                    "A" + n(GetChildValue(materialCutListNode, "Qty", "1"), 3)                          +
                                    "C" + s(GetChildValue(materialCutListNode, "Comment", ""), 10)                      +
                                    "L" + n(GetChildValue(materialCutListNode, "Length", "0"), 5)               +
                                    "F0";
                            }
                        }
                    }
                }
            }

            // A final line break is always written, even when there are no records.
            sAllLines += "\r\n";
            FileInfo fi = new FileInfo(sFile);
            StreamWriter sw = fi.CreateText();
            sw.Write(sAllLines);
            sw.Close();
        }

        private string GetOptimizationResults(int BatchID)
        {
            // This overload always throws; only the Guid overload reads results.
            throw new Exception("This machine integration is not supported with the new database schema");
        }

        /// <summary>
        /// Reads the compressed OptimizationResults column for the batch and unzips the bytes into
        /// a string. A database null throws an exception that names the batch.
        /// </summary>
        private string GetOptimizationResults(Guid BatchID)
        {
            string results = "";

            using (var conn = m_oDA.GetFENMEROConn())
            {
                var cmd = new SqlCommand("SELECT OptimizationResults FROM Batch WHERE BID = @batchID", conn);
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@batchID", BatchID);

                var op = cmd.ExecuteScalar();
                if (op == DBNull.Value)
                {
                    throw new Exception("Batch " + BatchID.ToString() + " did not have optimization results.");
                }

                results = TormeVex.Zip.UnZipData((byte[])op);
            }

            return results;
        }


        private DataTable GetData(string assmSeqID)
        {
            // This overload always throws.
            throw new Exception("This machine integration is not supported with the new database schema");
        }

        private DataTable GetData(int assmSeqID)
        {
            // Returns a table that has no columns and no rows.
            return new DataTable();
           
        }

        /// <summary>
        /// Returns one row per part in the assembly sequence. Quantity is the assembly value times
        /// the part value. Because the instructions are left joins, a missing instruction gives a
        /// null column, and the last column is named EDiim exactly as spelled. Only the first table
        /// of the filled DataSet is returned.
        /// </summary>
        private DataTable GetData(Guid assmSeqID)
        {
            // Start with an an all-inclusive SQL Statement
            const string query = @"SELECT Q.QuoteNumber, Assembly.AssmValue * Part.PartValue AS Quantity, PartSequence.Bin, PIProfile.InstructionValue AS Profile, PIColor.InstructionValue AS Color, PIUnitHeight.InstructionValue AS UnitHeight, PIUnitWidth.InstructionValue AS UnitWidth, PICutLength.InstructionValue AS CutLength, PIComment.InstructionValue AS Comment, PIEdim.InstructionValue AS EDiim FROM AssemblySequence WITH (NOLOCK) INNER JOIN Assembly ON Assembly.AssmID = AssemblySequence.AssemblyID INNER JOIN PartSequence ON PartSequence.AssemblySequenceID = AssemblySequence.AssemblySequenceID INNER JOIN Part ON Part.PartID = PartSequence.PartID INNER JOIN dbo.LineItems LI ON LI.LineItemID = Assembly.LineItemID INNER JOIN dbo.LineItemMaster LIM ON LIM.LineItemMasterID = LI.LineItemMasterID INNER JOIN dbo.Quotes Q ON Q.QuoteID = LIM.QuoteID LEFT OUTER JOIN PartInstruction PIProfile ON PIProfile.PartID = Part.PartID AND PIProfile.Name = 'ProfileID' LEFT OUTER JOIN PartInstruction PIColor ON PIColor.PartID = Part.PartID AND PIColor.Name = 'Color' LEFT OUTER JOIN PartInstruction PIUnitHeight ON PIUnitHeight.PartID = Part.PartID AND PIUnitHeight.Name = 'UnitHeight' LEFT OUTER JOIN PartInstruction PIUnitWidth ON PIUnitWidth.PartID = Part.PartID AND PIUnitWidth.Name = 'UnitWidth' LEFT OUTER JOIN PartInstruction PICutLength ON PICutLength.PartID = Part.PartID AND PICutLength.Name = 'CutLength' LEFT OUTER JOIN PartInstruction PIComment ON PIComment.PartID = Part.PartID AND PIComment.Name = 'Comment' LEFT OUTER JOIN PartInstruction PIEDim ON PIEDim.PartID = Part.PartID AND PIEDim.Name = 'EDim' WHERE AssemblySequence.AssemblySequenceID = @assmSeqID";

            using (var oConn = m_oDA.GetFENMEROConn())
            {
                using (var oCmd = new SqlCommand(query, oConn))
                {
                    oCmd.Parameters.AddWithValue("@assmSeqID", assmSeqID);
                    SqlDataAdapter oAdapter = new SqlDataAdapter(oCmd);
                    DataSet oData = new DataSet();
                    oAdapter.Fill(oData);
                    return oData.Tables[0];
                }
            }
        }
    }
}
