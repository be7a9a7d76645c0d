/*
 * Writes a fixed-width welder text file from the part rows of the assembly sequences found for one
 * batch and machine. CreateOutputFile picks the output path, gets the sequence ids from the
 * data-access object, loads each sequence's parts through GetData and turns every row into one
 * record with s, n and FormatWLDItem. GetData relies on m_MachineID, which CreateOutputFile sets
 * before the loop, and DataAccess must be assigned before any call. The text goes to the first
 * path and is copied to the second when that path is set and differs.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Creates the welder integration file.
    /// </summary>
    public class SturtzWelder : ICreateMachineIntegrationFile
    {

        #region Properties

        private string m_DefaultFileName1 = "STURTZ.SAW";
        private string m_DefaultFileName2 = string.Empty;
        private string m_OutputFilePath1 = string.Empty;
        private string m_OutputFilePath2 = string.Empty;
        private string m_DefaultFilePath1 = string.Empty;

        public string OutputFilePath1
        {
            get
            {
                return m_OutputFilePath1;
            }
            set
            {
                m_OutputFilePath1 = value;
            }
        }

        public string OutputFilePath2
        {
            set
            {
                m_OutputFilePath2 = value;
            }
        }

        public string DefaultFileName1
        {
            get { return m_DefaultFileName1; }
        }

        public string DefaultFileName2
        {
            get { return m_DefaultFileName2; }
        }

        private bool m_bUseView;
        public bool UseView
        {
            set
            {
                m_bUseView = value;
            }
        }

        private View.ViewTypes m_oCurrentViewType;
        public View.ViewTypes CurrentViewType
        {
            set
            {
                m_oCurrentViewType = value;
            }
        }

        private XmlNode m_ConfigXMLNode;
        public XmlNode ConfigXML
        {
            set
            {
                m_ConfigXMLNode = value;
            }
        }
        #endregion

        #region Public Methods

        public SturtzWelder()
        {

        }

        /// <summary>
        /// Left-aligns the value in exactly len characters after removing double quotes, so ("ABC",
        /// 5) gives "ABC  " and ("ABCDEFG", 5) gives "ABCDE".
        /// </summary>
        protected string s(object o, int len)
        {
            string res = o.ToString();

            res = res.Replace("\"", string.Empty);
            res = res.PadRight(len, ' ');
            if (res.Length > len) res = res.Substring(0, len);
            return res;
        }

        /// <summary>
        /// Right-aligns the value with leading spaces in exactly len characters after removing
        /// double quotes. Longer text keeps its first len characters, so (7, 4) gives "   7" and
        /// (12345, 4) gives "1234".
        /// </summary>
        protected string n(object o, int len)
        {
            string res = o.ToString();

            res = res.Replace("\"", string.Empty);
            res = res.PadLeft(len, ' ');
            if (res.Length > len) res = res.Substring(0, len);
            return res;
        }


        protected BaseDataAccess m_oDA;
        public BaseDataAccess DataAccess { set { m_oDA = value; } }


        private int m_MachineID = 0;


        public bool CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs)
        {
            throw new NotImplementedException("CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs) is not implemented by this integration.");
            
        }


        /// <summary>
        /// Create the output file
        /// </summary>
        public bool CreateOutputFile(CreateOutputFileParameters parameters)
        {
            int batchID = parameters.BatchID;
            int machineID = parameters.MachineID;
            List<string> oViewData = parameters.ViewData;
            string outTextAll = string.Empty;
           

            // get the file names to output
            string strOut1 = m_OutputFilePath1;
            string strOut2 = m_OutputFilePath2;

            // use the second path when only it is configured
            if ((strOut1.Trim() == string.Empty) && (strOut2.Trim() != string.Empty))
            {
                strOut1 = strOut2;
                strOut2 = string.Empty;
            }

            // With no path configured, the method returns false before any database call.
            if ((strOut1.Length == 0) && (strOut2.Length == 0)) return false;
            

            // GetData reads this field, so it must be set before the row loop.
            m_MachineID = machineID;



            List<int> batchOrders = new List<int>();
            // When a view is in use but no view data was passed, no sequences are read and the
            // file holds only one line break.
            if ((oViewData.Count > 0) || (!m_bUseView))
                batchOrders = m_oDA.GetAssemblySeqIDsForMachineAndBatch(batchID, machineID, oViewData, m_oCurrentViewType);

            string data = "";

            for (int i = 0; i < batchOrders.Count; i++)
            {
                int assmSeqID = Convert.ToInt32(batchOrders[i]);

                DataTable dt = GetData(assmSeqID);

                for (int j = 0; j < dt.Rows.Count; j++)
                {
                    DataRow row = dt.Rows[j];

                    // Records are joined by CRLF here, and one more CRLF is added after the loop,
                    // so every record ends with CRLF, the last one included.
                    if (data.Length > 0) { data += "\r\n"; }

                    // Record layout: K plus 10 characters of quote number, P plus 5 of profile
                    // digits, T plus a 2-digit color code, N plus 4 of bin, A plus 3 of quantity,
                    // X plus 5 derived from the unit height, Y plus 5 from the unit width, then
                    // F0.
                    data += "K" + s(row["QuoteNumber"], 10)
                        + "P" + FormatWLDItem("P", s(row["Profile"], 5), 5)
                        + "T" + FormatWLDItem("T", s(row["Color"], 2), 2)
                        + "N" + n(row["Bin"], 4)
                        + "A" + n(row["Quantity"], 3)
                        + "X" + FormatWLDItem("X", n(row["UnitHeight"], 5), 5)
                        + "Y" + FormatWLDItem("Y", n(row["UnitWidth"], 5), 5)
                        + "F0";

                }
            }


            outTextAll = data + "\r\n";

            // CreateText creates or overwrites the file, so each run replaces the previous output.
            // Errors here propagate, because the method has no catch.
            FileInfo fi = new FileInfo(strOut1);
            StreamWriter sw = fi.CreateText();
            sw.Write(outTextAll);
            sw.Close();

            // if file output allowed in second location..write the file again to the alternate location
            if ((File.Exists(strOut1)) & (strOut2.Length > 0) && (strOut1 != strOut2))
                File.Copy(strOut1, strOut2, true);


            return true;
        }

        /// <summary>
        /// Used to format the filed items correctly
        /// </summary>
        /// <param name="subItem">The title of the subItem, as befitting </param>
        /// <param name="content">The content of the item</param>
        /// <param name="pad">For formatting the number as required by
        /// STURTZ spec, had it been standard Visual Basic, I would
        /// have used the format number option.</param>
        /// <returns></returns>
        private string FormatWLDItem(string subItem, string content, int pad)
        {
            switch (subItem)
            {
                // Keeps only the digit characters, which are the ones int.Parse accepts on their
                // own, and pads the result with spaces to pad, so "AB123" gives "123  ". The input
                // is at most 5 characters because s has already cut it.
                case "P":
                    string vProfile = "";
                    for (int i = 0; i < content.Length; i++)
                    {
                        try
                        {
                            string s = content.Substring(i, 1);
                            int.Parse(s);
                            vProfile += s;
                        }
                        catch { }
                    }
                    if (vProfile.Length < pad)
                    {
                        vProfile = vProfile.PadRight(pad, ' ');
                    }
                    return vProfile;

                case "T"://01 for white 02 for Bronce
                    // The comparison ignores case, so "wh" also gives 01. A one-letter color
                    // padded to "W " gives 02.
                    if (content.ToUpper().CompareTo("WH") == 0) return "01";
                    else return "02";

                // Drops the first two characters of the 5-wide right-aligned value and fills zeros
                // on the right. A value of 480 arrives as "  480", becomes "480", then "48000". Y
                // below does the same with the unit width.
                case "X":
                    return content.Substring(2).PadRight(5, '0');

                case "Y":
                    return content.Substring(2).PadRight(5, '0');
                default:
                    return content;
            }
        }

        #endregion
        #region Helper Methods

        /// <summary>
        /// Returns the part rows for one assembly sequence on the machine held in m_MachineID. The
        /// table must contain every column that CreateOutputFile reads from a row.
        /// </summary>
        private DataTable GetData(int assmSeqID)
        {
            return m_oDA.GetPartsForAssemblySequenceAndMachineForSturtzWelderIntegration(assmSeqID, m_MachineID);
        }
        #endregion

    }
}
