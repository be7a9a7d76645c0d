/*
 * Writes a fixed-width saw cut-list file for one batch and machine from the optimization XML.
 * CreateOutputFile picks the output path, loads the parts and gets the optimized XML. When the
 * root is FIXTUREGROUPS it writes one file per group, otherwise one file, and each file may be
 * copied to the second path. CreateMaterialCutListFile builds the lines with the s and n field
 * formatters and reads values through GetChildValue and GetConversion, both virtual so a subclass
 * can change how lengths are converted. The ConfigXML setter fixes the report and unit flags
 * before output, and the batch ID that CreateOutputFile stores is read later when the report is
 * prepared.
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
    /// Same cut-list writer as SturtzSawOptimized, except that it calls GetOptimizedXML with the
    /// extra true argument. It reads the same SturtzSawOptimized config section.
    /// </summary>
    public class SturtzSawOptimizedJobName : ICreateMachineIntegrationFile
    {
        private bool m_bUseView;
        private ZALDETIA.View.ViewTypes m_oCurrentViewType;

        /// <summary>
        /// This is the primary output path; when it is empty, CreateOutputFile falls back to
        /// OutputFilePath2.
        /// </summary>
        public string OutputFilePath1
        {
            get { return m_OutputFilePath1; }
            set { m_OutputFilePath1 = value; }
        }

        /// <summary>
        /// This is the second path; the finished file is copied there when it differs from the
        /// first.
        /// </summary>
        public string OutputFilePath2
        {
            set { m_OutputFilePath2 = value; }
        }

        /// <summary>
        /// The default name is only reported through DefaultFileName1; CreateOutputFile writes to
        /// the path properties, not to this name.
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
        /// With neither flag set, or with unparseable input, the value comes back unchanged.
        /// Example: 10.02 inches to metric gives "255", because the result is rounded to whole
        /// millimetres.
        /// </summary>
        public virtual string GetConversion(string sValue)
        {
            string sConvertedValue = sValue;

            try
            {
                if ( m_bConvertToImperial )
                {
                    // Converts millimetres to inches without rounding, so "25.4" gives "1".
                    sConvertedValue = (Convert.ToDouble(sValue, CultureInfo.InvariantCulture) / 25.4).ToString(CultureInfo.InvariantCulture);
                }
                else if ( m_bConvertToMetric )
                {
                    // Converts inches to whole millimetres; Math.Round's default rounds an exact
                    // half to the even whole number.
                    sConvertedValue = Math.Round(Convert.ToDouble(sValue, CultureInfo.InvariantCulture) * 25.4).ToString(CultureInfo.InvariantCulture);
                }
            }
            catch
            {}
            return sConvertedValue;
        }

        private XmlNode m_ConfigXMLNode;
        /// <summary>
        /// Each flag is read only when its attribute is present. Setting both conversions is
        /// rejected because only one can be applied.
        /// </summary>
        public XmlNode ConfigXML
        {
            set
            {
                m_ConfigXMLNode = value;
                // A null node is stored but leaves all three flags as they were, which is false
                // unless an earlier assignment set them.
                if ( value != null )
                {
                    // The paths begin with //, so they search the node's whole owner document, not
                    // just the part below the node.
                    if ( m_ConfigXMLNode.SelectSingleNode("//SturtzSawOptimized/config[@DisplayReport]") != null )
                    {
                        // Only the text true, in any letter case, sets the flag; any other text
                        // clears it.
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
                    // The check comes after all three reads, so conflicting attributes throw from
                    // this setter before any file is written.
                    if ( m_bConvertToImperial && m_bConvertToMetric )
                    {
                        throw new Exception("Both ConvertToImperial and ConvertToMetric set to true");
                    }
                }
            }
        }

        /// <summary>
        /// Holds the batch of the last CreateOutputFile call; PrepareXMLDocumentForReport looks up
        /// its name, so calling DisplayReport without a prior CreateOutputFile passes 0 to
        /// GetBatchName.
        /// </summary>
        private int m_gBatchID;

        bool m_bDisplayReport;
        bool m_bConvertToImperial;
        bool m_bConvertToMetric;

        public SturtzSawOptimizedJobName()
        {}

	    /// <summary>
	    /// Left-justified text field of exactly len characters. Double quotes are removed, then the
	    /// value is padded with spaces or cut off at the right.
	    /// </summary>
	    protected string s(object o, int len)
	    {
            // For example, s("NEWBAR", 10) gives "NEWBAR" followed by four spaces; a null o throws
            // here.
            string sVal = o.ToString();
            sVal = sVal.Replace("\"", string.Empty);
			sVal = sVal.PadRight(len,' ');
			// This is only reached when the value was already longer than len, since PadRight
			// never shortens a string.
			if(sVal.Length>len)
			{
				sVal = sVal.Substring(0,len);
			}
			return sVal;
	    }

	    /// <summary>
	    /// Right-justified field of exactly len characters. A value that is too long keeps its
	    /// leftmost characters, so n("123456",5) gives "12345".
	    /// </summary>
	    protected string n(object o, int len)
	    {
            // For example, n("1", 3) gives two spaces and then "1".
            string sVal = o.ToString();
            sVal = sVal.Replace("\"", string.Empty);
			sVal = sVal.PadLeft(len,' ');
			if(sVal.Length>len)
			{
				sVal = sVal.Substring(0,len);
			}
			return sVal;
	    }

	    protected BaseDataAccess m_oDA;
	    public BaseDataAccess DataAccess
	    {
		    set
		    {
			    m_oDA = value;
		    }
	    }
        /// <summary>
        /// Returns the inner text of the first direct child whose name matches regardless of case,
        /// or Default when there is none. A part's Length goes through GetConversion, like the
        /// bar's MaterialLength.
        /// </summary>
        public virtual string GetChildValue(XmlNode node, string ChildName, string Default)
        {
            // Only direct children are searched, and the first match wins when names repeat.
            foreach( XmlNode childNode in node.ChildNodes )
            {
                if ( childNode.Name.ToUpper() == ChildName.ToUpper() )
                {
                    // The test is on the requested name, so only a Length lookup is converted;
                    // MaterialLength is converted by its caller instead.
                    return ChildName.ToUpper() == "LENGTH" ? GetConversion(childNode.InnerText) : childNode.InnerText;
                }
            }
            
            return Default;
        }

        /// <summary>
        /// Works like GetChildValue but returns the node itself, or null when no direct child
        /// matches.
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

        public bool CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs)
        {
            // This integration works only through the parameters overload below; this overload
            // always throws.
            throw new NotImplementedException("CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs) is not implemented by this integration.");
        }

        /// <summary>
        /// Returns false when neither path is set or when optimization returns empty XML. An empty
        /// first path is replaced by the second.
        /// </summary>
        public bool CreateOutputFile(CreateOutputFileParameters parameters)
        {
            var batchID = parameters.BatchID;
            var machineID = parameters.MachineID;
            var viewData = parameters.ViewData;

            m_gBatchID = batchID;

            // For example, an empty path 1 and a path 2 of "D:\Saw\STURTZ.SAW" become path 1
            // "D:\Saw\STURTZ.SAW" and an empty path 2, so no copy is made.
            string sDefaultPath1 = m_OutputFilePath1;
            string sDefaultPath2 = m_OutputFilePath2;
            if (sDefaultPath1.Trim() == string.Empty && sDefaultPath2.Trim() != string.Empty)
            {
                sDefaultPath1 = sDefaultPath2;
                sDefaultPath2 = string.Empty;
            }
            if (sDefaultPath1.Length == 0 && sDefaultPath2.Length == 0)
                return false;

            // The parts for this batch and machine feed the optimizer; an empty string coming back
            // is reported as a failure below.
            var allPartsForMachineAndBatch = m_oDA.GetAllPartsForMachineAndBatch(batchID, machineID);
            string sXML = MachineIntegrationHelper.GetOptimizedXML(m_oDA, allPartsForMachineAndBatch, true, new SchedulerConfiguration());
            if (sXML.Length > 0)
            {

                XmlDocument reportDoc = new XmlDocument();
                reportDoc.LoadXml(sXML);
                // Check for " fixturegroup" elements
                if (reportDoc.DocumentElement.Name.ToUpper() == "FIXTUREGROUPS")
                {
                    int i = 1;
                    // The extension text is replaced anywhere it appears in the path, giving
                    // per-group names like "STURTZ_A.SAW", or "STURTZ_2.SAW" for an unnamed group.
                    FileInfo path = new FileInfo(sDefaultPath1);
                    // Each child of the root is one fixture group; i counts every group, named or
                    // not, so an unnamed group's suffix is its position.
                    foreach (XmlNode node in reportDoc.DocumentElement.ChildNodes)
                    {
                        var makeNode = node.SelectSingleNode("Name");

                        string sOutputPath1 = string.Empty;
                        string sOutputPath2 = string.Empty;
                        if (makeNode != null && makeNode.InnerText != string.Empty)
                        {
                            sOutputPath1 = SturtzSawOptimized.AddSuffixBeforeExtension(sDefaultPath1, path.Extension, "_" + makeNode.InnerText);
                            if (sDefaultPath2.Length > 0)
                            {
                                sOutputPath2 = SturtzSawOptimized.AddSuffixBeforeExtension(sDefaultPath2, path.Extension, "_" + makeNode.InnerText);
                            }
                        }
                        else
                        {
                            sOutputPath1 = SturtzSawOptimized.AddSuffixBeforeExtension(sDefaultPath1, path.Extension, "_" + i);
                            if (sDefaultPath2.Length > 0)
                            {
                                sOutputPath2 = SturtzSawOptimized.AddSuffixBeforeExtension(sDefaultPath2, path.Extension, "_" + i);
                            }
                        }
                        // Only the group's MaterialCutList children are written to its file.
                        CreateMaterialCutListFile(sOutputPath1, node.SelectNodes("MaterialCutList"));
                        // The copy is skipped when both paths are the same, since File.Copy would
                        // otherwise copy a file onto itself.
                        if (File.Exists(sOutputPath1) && sOutputPath2.Length > 0 && sOutputPath1 != sOutputPath2)
                        {
                            // Passing true lets a file left at the second path by an earlier run
                            // be replaced.
                            File.Copy(sOutputPath1, sOutputPath2, true);
                        }
                        i += 1;
                    }
                }
                else
                {
                    // Without fixture groups, the root itself must be MaterialCutList for any bar
                    // to be written; otherwise the file holds only the closing line break.
                    var rootNodes = reportDoc.SelectNodes("/MaterialCutList");
                    CreateMaterialCutListFile(sDefaultPath1, rootNodes);
                    if (File.Exists(sDefaultPath1) && sDefaultPath2.Length > 0 && sDefaultPath1 != sDefaultPath2)
                    {
                        File.Copy(sDefaultPath1, sDefaultPath2, true);
                    }
                }
                // The report is built after the machine files are written, so the id attributes
                // and ReportInfo it adds to reportDoc never reach those files.
                if ( m_bDisplayReport )
                {
                    DisplayReport(reportDoc);
                }
                // Returns true once optimization has returned XML, however many bars were written.
                return true;
            }
            else
            {
                // This is shown only when optimization returned empty XML, and nothing is written
                // in that case.
                TormeVex.ZALDETIABox.Show("Optimization failed, machine file was not created.", "Error", MessageBoxButtons.OK);
                return false;
            }
        }

        /// <summary>
        /// Numbers every MaterialCut from 1 in document order and appends ReportInfo/BatchName. It
        /// then writes the XML to a temporary file in the root of C: and returns its path.
        /// </summary>
        private string PrepareXMLDocumentForReport(XmlDocument xmlDoc)
        {
            // For example, the third MaterialCut in document order gets id="3".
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

            // ReportInfo goes last under the root, after the cut lists or fixture groups.
            xmlDoc.DocumentElement.AppendChild(nodeUserInfo);

            // A new Guid name keeps each report's file apart from files written earlier.
            string xmlFileName = @"C:\" + Guid.NewGuid().ToString() + ".xml";
            FileInfo file = new FileInfo(xmlFileName);
            StreamWriter writer = file.CreateText();

            string xmlText = xmlDoc.OuterXml.Trim();

            writer.Write(xmlText);
            writer.Close();

            return xmlFileName;
        }

        /// <summary>
        /// The temporary XML file is deleted after the report has been run and the viewer shown.
        /// </summary>
        public void DisplayReport(XmlDocument xmlDoc) {
            // The report is given the temporary file's path, not the document.
            string xmlFileName = PrepareXMLDocumentForReport(xmlDoc);
            var actReport = ZALDETIA.ActiveReports.ActiveReportStandardReports.GetSturtzSawOptimizedReport(xmlFileName);

            actReport.RunReport(false);

            frmReportViewer actReportViewer = new frmReportViewer(actReport);
            actReportViewer.Show();

            FileInfo fileInfo = new FileInfo(xmlFileName);
            fileInfo.Delete();
        }

        /// <summary>
        /// Writes one "NEWBAR" line per bar followed by its non-scrap parts, as fixed-width K10 P5
        /// T2 N4 A3 C10 L5 fields plus "F0". Lines are CRLF-separated with a trailing CRLF, and an
        /// existing file is overwritten.
        /// </summary>
        private void CreateMaterialCutListFile(string sFile, XmlNodeList nodeList)
        {
            // A CRLF is placed before every line except the first, and the final CRLF is added
            // after the loop.
            string sAllLines = "";
            foreach ( XmlNode childNode in nodeList )
            {
                // Nodes with other names are skipped, so a list that holds none writes only the
                // closing CRLF.
                if ( childNode.Name.ToUpper() == "MATERIALCUTLIST" )
                {
                    foreach ( XmlNode fixtureGroupNode in childNode.ChildNodes )
                    {
                        if ( sAllLines.Length > 0 ) 
                        {
                            sAllLines += "\r\n";
                        }
                        // MaterialLength is not named Length, so GetChildValue returns it
                        // unchanged and it is converted once, here; a missing value becomes "0",
                        // which still converts to "0".
                        string sMatLen = GetChildValue(fixtureGroupNode, "MaterialLength", "0");
                        sMatLen = GetConversion(sMatLen);
                        // For example, Profile "AB12", Color "W" and a converted length of 6000
                        // give KNEWBAR and four spaces, PAB12 and a space, TW and a space, N and
                        // four spaces, A with two spaces and 1, C and ten spaces, L with a space
                        // and 6000, then F0.
                        sAllLines += "K" + s("NEWBAR", 10)	                                              +
                            "P" + s(GetChildValue(fixtureGroupNode, "Profile", ""), 5)      		   +
                            "T" + s(GetChildValue(fixtureGroupNode, "Color", ""), 2)                   +
                            "N" + n("", 4)                                                              +
                            "A" + n("1", 3)                                                             +
                            "C" + s("", 10)                                                             +
                            "L" + n(sMatLen, 5)                                                        +
                            "F0";
                        // Each bar needs a CutParts child, because GetChild returns null without
                        // one and a foreach over null throws.
                        foreach( XmlNode materialCutListNode in GetChild(fixtureGroupNode, "CutParts") )
                        {
                            // Every cut part needs an IsScrap value, because Convert.ToBoolean
                            // cannot parse the "" default.
                            if (! System.Convert.ToBoolean(GetChildValue(materialCutListNode, "IsScrap", "")) )
                            {
                                if ( sAllLines.Length > 0 ) 
                                {
                                    sAllLines += "\r\n";
                                }
                                // A part's Length passes through GetConversion inside
                                // GetChildValue; the other fields are written as stored, and Qty
                                // defaults to 1.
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

            // The final CRLF is written even when no bar was found, so the file always ends with
            // CRLF.
            sAllLines += "\r\n";
            FileInfo fi = new FileInfo(sFile);
            // The folder must already exist, because CreateText does not create it.
            StreamWriter sw = fi.CreateText();
            sw.Write(sAllLines);
            sw.Close();
        }




        private string GetOptimizationResults(int BatchID)
        {
            string results = "";
            // The connection is disposed when the block ends, after the bytes have been unzipped.
            using (var conn = m_oDA.GetFENMEROConn())
            {
                // BatchID is passed as a parameter, not concatenated into the SQL. The stored
                // results are zipped bytes and are unzipped into a string.
                var cmd = new SqlCommand("SELECT OptimizationResults FROM Batch WHERE BID = @batchID", conn);
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@batchID", BatchID);

                var op = cmd.ExecuteScalar();
                // A NULL column throws, with the batch number in the message, rather than
                // returning an empty string.
                if (op == DBNull.Value)
                {
                    throw new Exception("Batch " + BatchID.ToString() + " did not have optimization results.");
                }
                results = TormeVex.Zip.UnZipData((byte[])op);
            }
            return results;
        }

        /// <summary>
        /// Returns one row per part sequence of the given assembly sequence, with Quantity as the
        /// assembly value times the part value; the LEFT joins leave an instruction column DBNull
        /// when the part lacks that instruction.
        /// </summary>
        private DataTable GetData(string assmSeqID)
        {
            // Start with an an all-inclusive SQL Statement
            string query = @"SELECT Q.QuoteNumber, Assembly.AssmValue * Part.PartValue AS Quantity, PartSequence.Bin, PIProfile.InstructionValue AS Profile, PIColor.InstructionValue AS Color, PIUnitHeight.InstructionValue AS UnitHeight, PIUnitWidth.InstructionValue AS UnitWidth, PICutLength.InstructionValue AS CutLength, PIComment.InstructionValue AS Comment, PIEdim.InstructionValue AS EDiim FROM AssemblySequence WITH (NOLOCK) INNER JOIN Assembly ON Assembly.AssmID = AssemblySequence.AssemblyID INNER JOIN PartSequence ON PartSequence.AssemblySequenceID = AssemblySequence.AssemblySequenceID INNER JOIN Part ON Part.PartID = PartSequence.PartID INNER JOIN dbo.LineItems LI ON LI.LineItemID = Assembly.LineItemID INNER JOIN dbo.LineItemMaster LIM ON LIM.LineItemMasterID = LI.LineItemMasterID INNER JOIN dbo.Quotes Q ON Q.QuoteID = LIM.QuoteID LEFT OUTER JOIN PartInstruction PIProfile ON PIProfile.PartID = Part.PartID AND PIProfile.Name = 'ProfileID' LEFT OUTER JOIN PartInstruction PIColor ON PIColor.PartID = Part.PartID AND PIColor.Name = 'Color' LEFT OUTER JOIN PartInstruction PIUnitHeight ON PIUnitHeight.PartID = Part.PartID AND PIUnitHeight.Name = 'UnitHeight' LEFT OUTER JOIN PartInstruction PIUnitWidth ON PIUnitWidth.PartID = Part.PartID AND PIUnitWidth.Name = 'UnitWidth' LEFT OUTER JOIN PartInstruction PICutLength ON PICutLength.PartID = Part.PartID AND PICutLength.Name = 'CutLength' LEFT OUTER JOIN PartInstruction PIComment ON PIComment.PartID = Part.PartID AND PIComment.Name = 'Comment' LEFT OUTER JOIN PartInstruction PIEDim ON PIEDim.PartID = Part.PartID AND PIEDim.Name = 'EDim' WHERE AssemblySequence.AssemblySequenceID = @assmSeqID";
            using (var oConn = m_oDA.GetFENMEROConn())
            {
                using (var oCmd = new SqlCommand(query, oConn))
                {
                    oCmd.Parameters.AddWithValue("@assmSeqID", assmSeqID);
                    SqlDataAdapter oAdapter = new SqlDataAdapter(oCmd);
                    DataSet oData = new DataSet();
                    oAdapter.Fill(oData);
                    // The DataSet holds the result of only the one SELECT, so its first table is
                    // returned; disposing the command and connection afterwards does not empty it.
                    return oData.Tables[0];
                }
            }
        }
    }
}
