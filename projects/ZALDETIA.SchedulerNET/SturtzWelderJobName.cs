/*
 * Writes a fixed-width welder text file for one batch and machine, keying each record by a code
 * built from the contact's job name and the line item number. CreateOutputFile picks the output
 * path, gets the assembly sequence ids from the data-access object, reads each sequence's part
 * rows through GetData and formats every row with s, n, Conversion and FormatWLDItem. GetData uses
 * m_MachineID, which CreateOutputFile sets before the loop, so DataAccess must be assigned before
 * any call. The text goes to the first path and is copied to the second when that path is set and
 * differs.
 */
using System;
using System.Collections.Generic;

using System.Data;
using System.IO;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Creates the welder integration file, keyed by the contact's job name.
    /// </summary>
    public class SturtzWelderJobName : ICreateMachineIntegrationFile
    {
        #region Properties

        private string m_DefaultFileName1 = "STURTZ.WLD";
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

        public SturtzWelderJobName()
        {

        }

        protected string s(object o, int len)
        {
            string res = o.ToString();

            res = res.Replace("\"", string.Empty);
            res = res.PadRight(len, ' ');
            if (res.Length > len) res = res.Substring(0, len);
            return res;
        }

        /// <summary>
        /// Right-aligns the value with leading zeros after removing double quotes, without cutting
        /// it, so (7, 4) gives "0007" but (12345, 4) stays "12345" and widens the record by one
        /// character.
        /// </summary>
        protected string n(object o, int len)
        {
            string res = "";
            res = o.ToString();

            res = res.Replace("\"", string.Empty);
            res = res.PadLeft(len, '0');
            return res;
        }

        /// <summary>
        /// Turns an inch value into tenths of a millimetre: it multiplies by 25.4, rounds to one
        /// decimal, then multiplies by 10. So 10 gives 254, then 2540, returned as "2540".
        /// double.Parse throws on text that is not a number.
        /// </summary>
        protected string Conversion(object o)
        {
            double temp = double.Parse(o.ToString().Replace("\"", string.Empty)) * 25.4;
            temp = System.Math.Round(temp, 1) * 10;
            return temp.ToString();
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
            

            m_MachineID = machineID;



            List<int> batchOrders = new List<int>();
            // When a view is in use but no view data is given, no sequences are read and the file
            // holds only one line break.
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
                    // The K value is the contact's job name with dashes removed, trimmed and cut
                    // to 7 characters, followed by LIMNumber / 100 zero-padded to 3 digits. The
                    // division is integer, so job name "AB-12345X" with LIMNumber 1250 gives
                    // "AB12345" plus "012", exactly the 10 characters of the K field. Shorter job
                    // names are padded with spaces by s. Convert.ToInt16 throws for a LIMNumber
                    // outside -32768 to 32767.
                    string projectCode = m_oDA.GetContactXML(row["Contact"].ToString().Trim(), "jobname");
                    projectCode = projectCode.Replace("-", "");
                    if (projectCode.Trim().Length > 7)
                        projectCode = projectCode.Trim().Substring(0, 7) + Convert.ToString(Convert.ToInt16(row["LIMNumber"]) / 100).PadLeft(3, '0');
                    else
                        projectCode = projectCode.Trim() + Convert.ToString(Convert.ToInt16(row["LIMNumber"]) / 100).PadLeft(3, '0');

                    if (data.Length > 0) { data += "\r\n"; }

                    // Record layout: K (10), P (5 profile digits), T (2-digit color code), N (4,
                    // zero-padded), A (3, zero-padded), X from the unit width and Y from the unit
                    // height, both in tenths of a millimetre padded to 5 with zeros, then F0.
                    data += "K" + s(projectCode, 10)
                        + "P" + FormatWLDItem("P", s(row["Profile"], 5), 5)
                        + "T" + FormatWLDItem("T", s(row["Color"], 2), 2)
                        + "N" + n(row["Bin"], 4)
                        + "A" + n(row["Quantity"], 3)
                        + "X" + FormatWLDItem("X", Conversion(row["UnitWidth"]), 5)
                        + "Y" + FormatWLDItem("Y", Conversion(row["UnitHeight"]), 5)
                        + "F0";
                }
            }


            // Every record except the first is preceded by CRLF, and this final CRLF closes the
            // last one. CreateText overwrites any existing file at the path.
            outTextAll = data + "\r\n";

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
                // Keeps only the digit characters of the profile, which s has already cut to 5,
                // and pads them with spaces on the right, so "AB123" becomes "123  ".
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
                    // WH in any letter case gives 01; every other color value gives 02.
                    if (content.ToUpper().CompareTo("WH") == 0) return "01";
                    else return "02";

                // Left-pads the converted size with zeros to pad characters, so "2540" becomes
                // "02540". Values longer than pad are kept whole.
                case "X":
                    return content.PadLeft(pad, '0');

                case "Y":
                    return content.PadLeft(pad, '0');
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
