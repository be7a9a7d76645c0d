using System;
using System.Data;
using System.Data.SqlClient;
using System.Xml;
using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Same as SturtzSaw, except the order number is built from the contact's job name plus the
	/// line item master number.
	/// </summary>
	public class SturtzSawJobName  :ICreateMachineIntegrationFile
	{
		private string m_DefaultFileName1	= "STURTZ.SAW";
		private string m_DefaultFileName2	= string.Empty;
		private string m_OutputFilePath1	= string.Empty;
		private string m_OutputFilePath2	= string.Empty;
		private string m_DefaultFilePath1	= string.Empty;

		private bool m_bUseView;
		private ZALDETIA.View.ViewTypes m_oCurrentViewType;

		#region Construction and properties
		public string OutputFilePath1
		{
			get{return m_OutputFilePath1;}
			set{m_OutputFilePath1 = value;}
		}
		public string OutputFilePath2
		{
			set{m_OutputFilePath2 = value;}
		}

		public  string DefaultFileName1
		{
			get{return m_DefaultFileName1;}
		}
		public string DefaultFileName2
		{
			get{return m_DefaultFileName2;}
		}
		public bool UseView
		{
			set{ m_bUseView = value;}
		}
		public ZALDETIA.View.ViewTypes CurrentViewType
		{
			set{ m_oCurrentViewType = value;}
		}
		private System.Xml.XmlNode m_ConfigXMLNode;
		private bool m_bConvertToImperial;
		private bool m_bConvertToMetric;
		private bool m_bDisplayReport;
		private string GetConversion(string sValue)
		{
			string sRetVal = sValue;
			try
			{
				if (m_bConvertToImperial)
					sRetVal = (Convert.ToDouble(sValue) / 25.4).ToString();
				else if (m_bConvertToMetric)
					sRetVal = (double.Parse(sValue) * 25.4).ToString();
			}
			catch {}
			return sRetVal;
		}
		public System.Xml.XmlNode ConfigXML
		{
			set 
			{ 
				m_ConfigXMLNode = value;
				if(value != null)
				{
					// This reads the same SturtzSaw config node as SturtzSaw, so both variants
					// share one configuration.
					if(m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@DisplayReport]") != null)
						m_bDisplayReport = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@DisplayReport").InnerText.ToLower() == "true";
					if(m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@ConvertToImperial]") != null)
						m_bConvertToImperial = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@ConvertToImperial").InnerText.ToLower() == "true";
					if(m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@ConvertToMetric]") != null)
						m_bConvertToMetric = m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@ConvertToMetric").InnerText.ToLower() == "true";
					if(m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config[@BarLength]") != null)
						m_fBarLength = (float)Convert.ToDecimal(m_ConfigXMLNode.SelectSingleNode("//SturtzSaw/config/@BarLength").InnerText);
					if(m_bConvertToImperial && m_bConvertToMetric)
						throw new System.Exception("Both ConvertToImperial and ConvertToMetric set to true");
				}
			}
		}


		#endregion

		#region Public methods

		public SturtzSawJobName()
		{
		}

		#endregion

		#region ICreateMachineIntegrationFile Members

		#region properties
		private float m_fBarLength = 60198;
		private int m_MachineID;
		public int MachineID
		{
			get
			{
				return m_MachineID;
			}
			set
			{
				m_MachineID = value;
			}
		}
		#endregion
		
		#region Utility functions
		protected string s(object o, int len)
		{
				string sOutValue = o.ToString();
				sOutValue = sOutValue.Replace("\"",string.Empty);
				sOutValue = sOutValue.PadRight(len,' ');
				if(sOutValue.Length > len)
				 sOutValue = sOutValue.Substring(0,len);
			return sOutValue;
		}
		protected string n(object o, int len)
		{
			string sOutValue = o.ToString();
			sOutValue = sOutValue.Replace("\"",string.Empty);
			sOutValue = sOutValue.PadLeft(len,'0');
			if(sOutValue.Length > len)
				sOutValue = sOutValue.Substring(0,len);
			return sOutValue;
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
			set
			{m_oDA = value;}
		}
		public bool CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs)
		{
			throw new System.NotImplementedException("CreateOutputFile(int WorkOrderID, string AssemblySequenceIDs) is not implemented by this integration.");
		}
		/// <summary>
		/// The entry point for any machine integration.  It
		/// uses BatchID and MachineID to retrieve data for a 
		/// given batch and machine (via the DataAccess object)
		/// and builds a file in a format that is 
		/// specific to the machine integration.
		/// The object has a direct reference to the 
		/// active DataAccess object.
		/// </summary>
		/// <param name="parameters">The current BatchID, MachineID and view data.
		/// The view data can be interpreted as WorkOrders or AssemblySequences, check the 
		/// CurrentViewType to determine how to use this data.</param>
		/// <returns></returns>
		// This function is used to create the machine interface file
		public bool CreateOutputFile(CreateOutputFileParameters parameters)
		{
			int BatchID = parameters.BatchID;
			int MachineID = parameters.MachineID;
			List<string> oViewData = parameters.ViewData;

			string sOutput = string.Empty;

			//Get the AssemblySequenceIDs for the given batch and machine
			//from the DataAccess object.
			string sOutputFilePath1 = m_OutputFilePath1;
			string sOutputFilePath2 = m_OutputFilePath2;
			//if the main one is empty use the other one
			if(sOutputFilePath1.Trim() == string.Empty && sOutputFilePath2.Trim() != string.Empty)
			{
				sOutputFilePath1 = sOutputFilePath2;
				sOutputFilePath2 = string.Empty;
			}

			if(sOutputFilePath1.Length == 0 && sOutputFilePath2.Length == 0)
				return false;

			//the "Test" button is machine specific, so keep the MachineID
			m_MachineID = MachineID;

			List<int> assemblySeqIDs = new List<int>();

			//Get the Assembly Sequence either using the list of IDs
			//passed in or from the batch
			if(oViewData.Count > 0 || !m_bUseView)
				assemblySeqIDs = m_oDA.GetAssemblySeqIDsForMachineAndBatch(BatchID, MachineID, oViewData, m_oCurrentViewType);
				
			string sUDFs = "";

			// This counter is shared across every PrintBar call in the file, as in SturtzSaw.
			Single l = 10000000000;
			int iAssemblySeqID = 0;
			string sIDs = string.Empty;
			for(int n = 0;n < assemblySeqIDs.Count;n++)
			{
				iAssemblySeqID = Convert.ToInt32(assemblySeqIDs[n]);

				sIDs = sIDs + "'" + iAssemblySeqID.ToString() + "',";

			}
			if(sIDs.Length > 0)
			{
				sIDs = sIDs.Trim().Substring(0, sIDs.Length-1);
			} else
			{
				sIDs = "'" + string.Empty + "'";
			}
			DataTable dt = m_oDA.GetPartsForAssemblySequenceAndMachineForSturtzSawIntegration(sIDs, MachineID);
			sIDs = string.Empty;

			Bar bar = new Bar(m_fBarLength);
			string sAssmSeqID = string.Empty;
			string strFilter = string.Empty;
			if(m_oCurrentViewType == ZALDETIA.View.ViewTypes.WorkOrder)
                strFilter = "WorkOrderID";
			else
                strFilter = "AssemblySequenceID";


			if (oViewData.Count > 0)
			{
				foreach (string assemblySequenceID in oViewData)
				{
					//Select data where the view sequence is equal to the current view item
					DataRow[] drs = dt.Select(strFilter + "= '" + assemblySequenceID.ToString() + "'");
					if (drs.Length == 0)
						continue;
					//All the rows from the datatable will be added to the same bar
					//unless the assembly sequence changes
					try
					{
						for (int i = 0; i < drs.Length; i++)
						{
							DataRow dr = drs[i];
							// A new Bar starts only when the assembly sequence changes, so rows
							// must be grouped by sequence.
							if (dr["AssemblySequenceID"].ToString() != sAssmSeqID)
							{
								bar = new Bar(m_fBarLength);
								sAssmSeqID = dr["AssemblySequenceID"].ToString();
							}
							SawEntry oEntry = new SawEntry();
							oEntry = WriteData(dr);
							bar.AddEntry(oEntry);
							if (sUDFs.Length > 0) sUDFs = sUDFs + "\r\n";
							sUDFs = sUDFs + bar.PrintBar(ref l, dr["BarCount"].ToString());
							bar.GetEntries().Clear();
						}
					}
					catch
					{
						//a failing view item is skipped
					}
				}
			}
			else
			{
				for (int i = 0; i < dt.Rows.Count; i++)
				{
					DataRow dr = dt.Rows[i];
					if (dr["AssemblySequenceID"].ToString() != sAssmSeqID)
					{
						bar = new Bar(m_fBarLength);
						sAssmSeqID = dr["AssemblySequenceID"].ToString();
					}
					SawEntry oEntry = new SawEntry();
					oEntry = WriteData(dr);
					bar.AddEntry(oEntry);
					if (sUDFs.Length > 0) sUDFs = sUDFs + "\r\n";
					sUDFs = sUDFs + bar.PrintBar(ref l, dr["BarCount"].ToString());
					bar.GetEntries().Clear();
				}
			}
			//append required info
			sOutput = sUDFs + "\r\n";

			//write the file
			System.IO.FileInfo fi = new System.IO.FileInfo(sOutputFilePath1);
			System.IO.StreamWriter myFile = fi.CreateText();
			myFile.Write(sOutput);
			myFile.Close();

			if(System.IO.File.Exists(sOutputFilePath1))
			{
				//Copy a file to the second location
				if(sOutputFilePath2.Length > 0 && sOutputFilePath1 != sOutputFilePath2)
					System.IO.File.Copy(sOutputFilePath1,sOutputFilePath2,true);
			}
				
			return true;
		}
		#endregion
		private SawEntry WriteData(System.Data.DataRow dr)
		{
			SawEntry oEntry = new SawEntry();
			// The job name comes from the contact's XML with hyphens removed, and is trimmed
			// before it is cut.
			string sContactXML = m_oDA.GetContactXML(dr["Contact"].ToString().Trim(), "jobname");
			//strip out "-"
			sContactXML = sContactXML.Replace("-", "");
			
			// The length is checked on the trimmed text, the same text that is cut.
			if(sContactXML.Trim().Length > 7)
				//jobname cannot exceed 7 so cutting substring
				oEntry.orderNumber = sContactXML.Trim().Substring(0, 7) + Convert.ToString(Convert.ToInt16(dr["LIMNumber"])/100).PadLeft(3,'0');
			else
				oEntry.orderNumber = sContactXML.Trim() + Convert.ToString(Convert.ToInt16(dr["LIMNumber"])/100).PadLeft(3,'0');
			
			oEntry.quantity = "1";								// 4
			oEntry.binNumber = dr["Bin"].ToString();			// 50
			oEntry.profileID = dr["Profile"].ToString();		//8
			oEntry.colorCode = dr["Color"].ToString();			// 10
			if (dr["CutLength"] != System.DBNull.Value)
				oEntry.barLength = GetConversion(dr["CutLength"].ToString());
			else
				oEntry.barLength = "0";
			// Offset gets the same unit conversion as CutLength.
			if (dr["Offset"] != System.DBNull.Value)
				oEntry.offsetValue = GetConversion(dr["Offset"].ToString()); 
			else
				oEntry.offsetValue = "0";
			oEntry.freeField = dr["Comment"].ToString();
			return oEntry;
		}
	}

}
