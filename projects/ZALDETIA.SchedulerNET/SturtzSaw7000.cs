using System;
using System.Data;
using System.Collections.Generic;
using System.Collections;
using System.Data.SqlClient;
using System.Xml;
namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// This integration supports both imperial and metric machines
	/// uses the Sturtz 7000 machine.  The converstion is set in the config file
	/// The sorting is the same for both of them
	/// </summary>
	public class SturtzSaw7000 : ICreateMachineIntegrationFile
	{
		private string m_sDefaultFileName1 = "STURTZ.SAW";
		private string m_sDefaultFileName2 = string.Empty;
		private string m_sOutputFilePath1 = string.Empty;
		private string m_sOutputFilePath2 = string.Empty;
		private string m_sDefaultFilePath1 = string.Empty;
		private bool m_UseView;
		private bool m_ConvertToImperial;
		private bool m_ConvertToMetric;
		private bool m_DisplayReport;
		private bool m_PKInMetric;
		private bool m_InMetric;
		private int m_iBinSize;

		/// <summary>
		/// Colours are gathered across calls and never cleared, so one instance keeps colours from
		/// earlier runs.
		/// </summary>
		private List<string> m_alColors = new List<string>();

		#region Construction and properties
		public string OutputFilePath1
		{
			get{return m_sOutputFilePath1;}
			set{m_sOutputFilePath1 = value;}
		}
		public string OutputFilePath2
		{
			set{m_sOutputFilePath2 = value;}
		}

		public  string DefaultFileName1
		{
			get{return m_sDefaultFileName1;}
		}
		public string DefaultFileName2
		{
			get{return m_sDefaultFileName2;}
		}
		public bool UseView
		{
			set{ m_UseView = value;}
		}

		private System.Xml.XmlNode m_oConfigXMLNode;
		private ZALDETIA.View.ViewTypes m_oCurrentViewType;
		public ZALDETIA.View.ViewTypes CurrentViewType
		{
			set{ m_oCurrentViewType = value;}
		}
		public System.Xml.XmlNode ConfigXML
		{
			set 
			{ 
				m_oConfigXMLNode = value;
				if(value != null)
				{
					if(m_oConfigXMLNode.SelectSingleNode("//SturtzSaw7000/config[@PKInMetric]") != null)
						m_PKInMetric = m_oConfigXMLNode.SelectSingleNode("//SturtzSaw7000/config/@PKInMetric").InnerText.ToLower() == "true";
					if(m_oConfigXMLNode.SelectSingleNode("//SturtzSaw7000/config[@DisplayReport]") != null)
						m_DisplayReport = m_oConfigXMLNode.SelectSingleNode("//SturtzSaw7000/config/@DisplayReport").InnerText.ToLower() == "true";
					if(m_oConfigXMLNode.SelectSingleNode("//SturtzSaw7000/config[@ConvertToImperial]") != null)
						m_ConvertToImperial = m_oConfigXMLNode.SelectSingleNode("//SturtzSaw7000/config/@ConvertToImperial").InnerText.ToLower() == "true";
					if(m_oConfigXMLNode.SelectSingleNode("//SturtzSaw7000/config[@ConvertToMetric]") != null)
						m_ConvertToMetric = m_oConfigXMLNode.SelectSingleNode("//SturtzSaw7000/config/@ConvertToMetric").InnerText.ToLower() == "true";
					if(m_oConfigXMLNode.SelectSingleNode("//SturtzSaw7000/config[@BinSize]") != null)
						m_iBinSize = Convert.ToInt32(m_oConfigXMLNode.SelectSingleNode("//SturtzSaw7000/config/@BinSize").InnerText);
					if(m_ConvertToImperial && m_ConvertToMetric)
						throw new System.Exception("Both ConvertToImperial and ConvertToMetric set to true");
				}
				// The output is metric when converting to metric, or when the source is already
				// metric and no imperial conversion is requested.
				m_InMetric = (m_ConvertToMetric) || ((m_PKInMetric) && !m_ConvertToImperial);
			}
		}

		#endregion

		#region ICreateMachineIntegrationFile Members

		#region properties
		private int m_gMachineID;
		public int MachineID
		{
			get{return m_gMachineID;}
			set{m_gMachineID = value;}
		}
		#endregion

		/// <summary>
		/// The ApplicationDataAccess object that 
		/// the Machine Integration will use to retrieve
		/// data neccesary to build the machine integration
		/// output file.
		/// </summary>
    protected BaseDataAccess m_oDA;
    public BaseDataAccess DataAccess
		{
			set{m_oDA = value;}
		}
		public bool CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs)
		{
			throw new System.NotImplementedException("CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs) is not implemented by this integration.");
		}
		/// <summary>
		/// This machine integration is not supported with the
		/// new database schema, so this always throws.
		/// </summary>
		/// <param name="parameters">The current BatchID, MachineID and view data.</param>
		/// <returns></returns>
		public bool CreateOutputFile(CreateOutputFileParameters parameters)
		{
			throw new System.Exception("This machine integration is not supported with the new database schema");
		}

		private bool CreateOutputFileOldSchema(int BatchID, int MachineID, List<string> oViewData)
		{
			List<SawEntry7000> entries;
			DataTable dt;
			string file, entry = string.Empty, bins = string.Empty, seqIDs = string.Empty;

			//Get the AssemblySequenceIDs for the given batch and machine
			//from the DataAccess object.
			string sOutputFilePath1 = m_sOutputFilePath1;
			string sOutputFilePath2 = m_sOutputFilePath2;
			//if the main one is empty use the other one
			if (sOutputFilePath1.Trim() == string.Empty && sOutputFilePath2.Trim() != string.Empty)
			{
				sOutputFilePath1 = sOutputFilePath2;
				sOutputFilePath2 = string.Empty;
			}

            if (sOutputFilePath1.Length == 0 && sOutputFilePath2.Length == 0)
				return false;

			//the "Test" button is machine specific, so keep the MachineID
			m_gMachineID = MachineID;

            for (int n = 0; n < oViewData.Count; n++)
			{
                // Single quotes are doubled so that each view value stays one SQL string literal.
                seqIDs = seqIDs + "'" + (oViewData[n] ?? string.Empty).Replace("'", "''") + "',";
			}

            if (seqIDs.Length > 0)
			{
				seqIDs = seqIDs.Trim().Substring(0, seqIDs.Length-1);
			} else
			{
                seqIDs = "'" + Guid.Empty.ToString() + "'";
			}

            // The int overload is selected here, so the table comes back empty and the file
            // contains only a line break.
            dt = GetData(seqIDs, MachineID);

			entries = new List<SawEntry7000>();
			//Loop through all rows
			for (int i = 0; i < dt.Rows.Count; i++)
			{
				SawEntry7000 saw = new SawEntry7000();
				saw = SetSawData(dt.Rows[i]);
				entries.Add(saw);
			}

			entries = MergeList(entries);

			//combine all the lines
			foreach (SawEntry7000 saw in entries)
			{
				if (entry.Length > 0) entry += "\r\n";
				entry += saw.GetEntry();
			}
			//append required info
            file = entry + "\r\n";


			//write the file

            System.IO.FileInfo finfo = new System.IO.FileInfo(sOutputFilePath1);
            System.IO.StreamWriter myFile = finfo.CreateText();
            myFile.Write(file);

            myFile.Close();

            if (System.IO.File.Exists(sOutputFilePath1))
            {
                //Copy a file to the second location
                if (sOutputFilePath2.Length > 0 && sOutputFilePath1 != sOutputFilePath2)
                    System.IO.File.Copy(sOutputFilePath1, sOutputFilePath2, true);
            }
			
				
			return true;
		}


		#endregion

		/// <summary>
		/// Returns 0 when parsing fails. The metric conversion is skipped when the source is
		/// already metric, for example 10 inches gives 254.
		/// </summary>
		private double GetConversion(string value)
		{
            double retVal = 0.0D;
			try
			{
				retVal = Convert.ToDouble(value);
				if (m_ConvertToImperial)
					retVal /= 25.4;
				else if ((m_ConvertToMetric) && (!m_PKInMetric))
					retVal *= 25.4;
			}
			catch {}
			return retVal;
		}

		private SawEntry7000 SetSawData(System.Data.DataRow row)
		{
			double offset = 0d;
			double barLength = 0d;

			SawEntry7000 entry = new SawEntry7000();
			//Set all the variables to the SawEntry class. This class gets the data by column name.
			entry.OrderNumber = row["QuoteNumber"].ToString();  //26
			entry.Quantity = "1";								// 4
			entry.BinNumber = GetBinNumber(row["Bin"].ToString());			// 50
			//although the document says the length of 8 is
			//required for Profile (piInstruction=PartCode)
			//this will no be sufficient when dealing with
			//other inst in this field, which we EXPECT to happen
			//so, we will skip the check for max length and just
			//rely on the string being cut of by other function calls,
			//where the length is implicitly passed
			entry.ProfileID = row["Profile"].ToString();		//8
			entry.ColorCode = row["Color"].ToString();			// 10
			entry.FreeField = row["Comment"].ToString(); 		// 11
			if (row["CutLength"] != System.DBNull.Value)
				barLength = GetConversion(row["CutLength"].ToString());
			if (row["Offset"] != System.DBNull.Value)
				offset = GetConversion(row["Offset"].ToString());
			entry.BarLength = GetFinalLength(barLength, offset);
			
			// create the list of the colors so that later
			//we can sort them and make the file more readable
			if (!m_alColors.Contains(entry.ColorCode))
				m_alColors.Add(entry.ColorCode);

			return entry;
		}
		/// <summary>
		/// Adds the offset, then scales by 10 for metric or by 100 for imperial. For example, 12.34
		/// plus 0.5 gives 128.4, which rounds to "128" for metric, and 1284 for imperial.
		/// </summary>
		private string GetFinalLength(double barLength, double offset)
		{
			barLength = barLength + offset;
			barLength = barLength * 10;
			if (!m_InMetric)
				barLength = barLength * 10;
			//added this for those screwy floats that get messed up in the conversion
			//0.6131, for example, was return 5 or 61 instead of 6
			barLength = Math.Round(barLength, 0);
			return barLength.ToString();
		}

		//Converts the bin number into a lettered bin when a bin size is configured
		private string GetBinNumber(string calnoVioBinNumber)
		{
			string binNumber = calnoVioBinNumber;
			try

			{	
				// With BinSize 0 or an empty bin, the raw bin is kept. On any parse failure the
				// raw input is also kept, because catch returns binNumber.
				if(m_iBinSize > 0 && calnoVioBinNumber.Length > 0)
				{
					// The first three characters are removed when the bin is longer than three.
					if (calnoVioBinNumber.Length > 3)
						calnoVioBinNumber = calnoVioBinNumber.Substring(3);

					int bNum = Convert.ToInt32(calnoVioBinNumber);
					int remainder = bNum%m_iBinSize;
					int quotient = bNum/m_iBinSize;
					// With BinSize 10, bin 20 maps to "B010" rather than "C000", and bin 7 maps to
					// "A007". Exact multiples stay in the lower letter.
					if (quotient > 0 && remainder == 0)
					{
						remainder = m_iBinSize;
						quotient --;
					}
					binNumber = ((char)(quotient + 65)).ToString() + remainder.ToString().PadLeft(3,'0');
				}
			}
			catch {}
			return binNumber;
		}

		//"Sorts" the source list in the order that they will be printed
		private List<SawEntry7000> MergeList(List<SawEntry7000> entries)
		{
			List<SawEntry7000> oEntryEntryList = new List<SawEntry7000>();
			List<SawEntry7000> oSortedList = new List<SawEntry7000>();
			List<SawEntry7000> unmatchedEntries = new List<SawEntry7000>();
			
			//try to find entries with the same BinNumber and barLength
			// if they exist then, merge the profile ids and add them to the new list
			foreach (SawEntry7000 se in entries)
			{
				// An empty ProfileID marks the case where no match was found, so a real entry
				// whose profile was empty is also treated as unmatched.
				SawEntry7000 tempEntry = HasMatch(ref unmatchedEntries, se);
				if (tempEntry.ProfileID.Length > 0)
					oEntryEntryList.Add(tempEntry);
				else
					unmatchedEntries.Add(se);
			}

			//add all of the leftover entries to the new list
			foreach (SawEntry7000 se in unmatchedEntries)
			{
				// Each leftover entry is rewritten as its prefix letter, then "00", then its
				// digits, which keeps it in the same format as a merged profile.
				se.ProfileID = GetProfileID(se.ProfileID, "");
				oEntryEntryList.Add(se);
			}

			// sort the colors
			m_alColors.Sort();

			//do the printing
			ArrayList al = new ArrayList();
			List<SawEntry7000> cList = new List<SawEntry7000>();
			//loop through colors
			foreach (string tempColor in m_alColors)
			{
				//loop through entries
				// if different color continue
				foreach (SawEntry7000 sEntry in oEntryEntryList)
				{
					if (sEntry.ColorCode == tempColor)
					{
						// cList and al are cleared after each colour, so profiles are sorted
						// within each colour only.
						cList.Add(sEntry);
						if (!al.Contains(sEntry.ProfileID))
							al.Add(sEntry.ProfileID);
					}
				}
				al.Sort();
				//loop through profiles
				//  if they same profile then print
				foreach (string profile in al)
				{
					foreach (SawEntry7000 sEntry in cList)
					{
						if (sEntry.ProfileID == profile)
							oSortedList.Add(sEntry);
					}
				}
				al.Clear();
				cList.Clear();
			}
			return oSortedList;
		}

		//returns an entry who matches the criteria
		private SawEntry7000 HasMatch(ref List<SawEntry7000> unmatchedEntries, SawEntry7000 entry)
		{
			SawEntry7000 newEntry = new SawEntry7000();
			foreach (SawEntry7000 tempEntry in unmatchedEntries)
			{
				// Only the first match is merged, so at most two entries combine into one.
				if (tempEntry.BarLength == entry.BarLength && tempEntry.BinNumber == entry.BinNumber)
				{
					newEntry = tempEntry;
					newEntry.ProfileID = GetProfileID(tempEntry.ProfileID, entry.ProfileID);
					// The loop breaks right after Remove, which avoids changing the list while it
					// is still being enumerated.
					unmatchedEntries.Remove(tempEntry);
					break;
				}
			}
			return newEntry;
		}
		
		//Parses and alters the profile code that gets printed
		private string GetProfileID(string profile1, string profile2)
		{
			string retVal = "", preProfile = "G";
      int prof1 = 0, prof2 = 0;;
			
			if (profile1.Length > 0)
			{
				preProfile = profile1.Substring(0,1);
				profile1 = profile1.Substring(1);
			}
			else profile1 = "00";
			
			if (profile2.Length > 0)
				profile2 = profile2.Substring(1);
			else profile2 = "00";

			// Convert.ToInt16 throws on non-numeric or overflowing text, and nothing here catches
			// it.
			if (profile1.Length > 0)
				prof1 = Convert.ToInt16(profile1);
			
			if (profile2.Length > 0)
        prof2 = Convert.ToInt16(profile2);

			
			if (prof2 > prof1)
				retVal = preProfile + profile1 + profile2;
			else retVal = preProfile + profile2 + profile1;

			return retVal;
		}
		/// <summary>
		/// The string machine ID overload always throws.
		/// </summary>
		private System.Data.DataTable GetData(string assemblySequenceIDs, string machineID) {
			throw new System.Exception("This machine integration is not supported with the new database schema");
		}
    private System.Data.DataTable GetData(string assemblySequenceIDs, int machineID)
    {
        return new DataTable();
    }
		private System.Data.DataTable GetData(string assemblySequenceIDs, System.Guid machineID)
		{	
			// The IDs are concatenated into the IN clause, so the caller must pass them already
			// quoted. A machine with no MachinesToParts rows accepts every part, and "*" accepts
			// all parts for that machine.
			string sql = @"SELECT A.WorkOrderID, A.AssemblySequenceID, Q.QuoteID, Q.QuoteNumber, 
Part.PartID, A.Bin,
PIProfile.InstructionValue AS Profile, 
PIColor.InstructionValue AS Color,
PICutLength.InstructionValue AS CutLength,
PIComment.InstructionValue AS Comment,
PIOffset.InstructionValue AS Offset
FROM AssemblySequence A WITH (NOLOCK)
INNER JOIN Assembly WITH (NOLOCK) ON Assembly.ParentAssmID = A.AssemblyID
INNER JOIN Part WITH (NOLOCK) ON Part.ParentAssmID = Assembly.AssmID
INNER JOIN dbo.LineItems LI WITH (NOLOCK) ON LI.LineItemID = Assembly.LineItemID
INNER JOIN dbo.LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID 
INNER JOIN dbo.Quotes Q WITH (NOLOCK) ON Q.QuoteID = LIM.QuoteID 
LEFT OUTER JOIN PartInstruction PIProfile WITH (NOLOCK) ON PIProfile.PartID = Part.PartID AND PIProfile.Name = 'PartCode'
LEFT OUTER JOIN PartInstruction PIColor WITH (NOLOCK) ON PIColor.PartID = Part.PartID AND PIColor.Name = 'Color'
LEFT OUTER JOIN PartInstruction PICutLength WITH (NOLOCK) ON PICutLength.PartID = Part.PartID AND PICutLength.Name = 'CutLength'
LEFT OUTER JOIN PartInstruction PIComment WITH (NOLOCK) ON PIComment.PartID = Part.PartID AND PIComment.Name = 'Comment' 
LEFT OUTER JOIN PartInstruction PIOffset WITH (NOLOCK) ON PIOffset.PartID = Part.PartID AND PIOffset.Name = 'Offset' 
WHERE A.AssemblySequenceID in (" + assemblySequenceIDs.ToString() + ") and (EXISTS (" + 
	"SELECT * " +
	"FROM MachinesToParts " +
	"WHERE MachineID = '" + machineID.ToString() + "' AND (LOWER(MachinesToParts.PartNumber) = LOWER(Part.Code) OR MachinesToParts.PartNumber = '*')) OR " + 
	" NOT EXISTS ( " +
	"SELECT * " +
	"FROM MachinesToParts " +
	"WHERE MachineID = '" + machineID.ToString() + "') ) Order by A.SequenceNumber"
;
		using (SqlConnection conn = m_oDA.GetFENMEROConn()) {
			using (SqlCommand cmd = new SqlCommand(sql, conn)) {
				SqlDataAdapter da = new SqlDataAdapter(cmd);
				DataSet ds = new DataSet();
				da.Fill(ds);
				// The data is fully buffered by Fill before the connection is disposed, so the
				// table can be used after return.
				return ds.Tables[0];
			}
		}
		}
	}

}
